' Holds four Single dimension values exchanged with the controller through conv_buf and shows them
' as a two-column grid. The first three values are converted to display length units. The fourth
' row is recalculated from them on every display. Grid edits convert the first three rows back
' into area, while area(3) keeps its last received value.
Imports System.Linq
Imports DalnoMex
Imports SolnoLio

Public Class HouseDimensions
    Inherits cTable

#Region "Variables"

    Private Const ARRAY_SIZE = 4

    Dim area(ARRAY_SIZE - 1) As Single
    Private g_table As New datagridTable
    Dim lul_pic As String

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 67
        _ShowColumnsHeader = False
        lul_pic = DalnoMex.modConsts.SkinFolder & "CommonImages\lul.gif"
    End Sub
#End Region

    Public Overrides Sub CopyData(data_direction As DataDirection)
        CopyDataVer(data_direction)
    End Sub

    Private Sub CopyDataVer(data_direction As DataDirection)
        Dim general_del As Integer = 1

        For count As Integer = 0 To ARRAY_SIZE - 1
            ' All four elements are converted in index order for both directions, so receive and
            ' transmit share one layout.
            ElementConverterA(conv_buf, area(count), data_direction, general_del)
        Next
    End Sub

#Region "PrepareMDT"

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            AddRowToMDTTable("Dimention", -1, -1, 0, 0, "", "", "", 0, 0, MDT_DataTypes.STRING, MDT_FieldTypes.TextBoxView, MDT_UnitTypes.None, "", "", "", "", True, True, "", "")
            AddRowToMDTTable("Value", -1, -1, 1, 1, "", "{0:0.0}", "{0:0.0}", 0, 0, MDT_DataTypes.SINGLE, MDT_FieldTypes.TextBoxView, MDT_UnitTypes.M, "", "", "", "", False, True, "", "")

            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

#End Region

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = ARRAY_SIZE
        m_intTableTotalColumns = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        UpdateDataGridVer(dg_table)

    End Sub

    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)
        dg_table(0, 1) = LengthConvert(area(0), DataDirection.DIR_SET)
        dg_table(1, 1) = LengthConvert(area(1), DataDirection.DIR_SET)
        dg_table(2, 1) = LengthConvert(area(2), DataDirection.DIR_SET)
        ' Computed from the display-unit values: row1*row2 + (row0-row1)/2*row2. For example, with
        ' 12, 8 and 100, the result is 800 + 2*100 = 1000. It is shown in row 3 instead of the
        ' converted area(3).
        Dim calculation As Single = CSng((dg_table(1, 1) * dg_table(2, 1)) + (((dg_table(0, 1) - dg_table(1, 1)) / 2 * dg_table(2, 1))))
        dg_table(3, 1) = calculation

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer(dg_table)
    End Sub

    Private Sub UpdateStructVer(dg_table As datagridTable)
        ' Only rows 0 to 2 are written back, so the calculated row 3 never reaches area.
        area(0) = LengthConvert(CSng(dg_table(0, 1)), DataDirection.DIR_GET)
        area(1) = LengthConvert(CSng(dg_table(1, 1)), DataDirection.DIR_GET)
        area(2) = LengthConvert(CSng(dg_table(2, 1)), DataDirection.DIR_GET)
    End Sub
End Class
