Imports SolnoLio
Imports DalnoMex

Public Class CalibrationWaterPulseRatio
    Inherits cAC2000Table

    Private Water_Factor As Single

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 27
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Only version 1 is converted. Other versions leave Water_Factor and the buffer unchanged.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' This method handle convert the byte array to struct and visa versa.
    ''' </summary>
    ''' <param name="data_direction">Indicate about the flow of convert. Struct to convert buffer or buffer to struct.</param>
    ''' <remarks></remarks>
    Private Sub CopyDataVer1(data_direction As DataDirection)
        Dim _step As Integer = 1
        Utilities.ElementConverter(conv_buf, Water_Factor, data_direction, _step, IsBigEndian)

    End Sub

    ''' <summary>
    ''' This method handle the rows and cols number of the current table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' There is a single row, and only its column 1 is filled here.
        m_intTableTotalRows = 1
    End Sub

    ''' <summary>
    ''' This method handle the conversion between the structure property to the suitable table.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <param name="SelectedLang">Represent the user language.</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' This method handle the conversion between the structure property to the suitable table.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <remarks></remarks>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Unlike the feed ratio, the factor goes in unformatted, in row 0, which is the table's
        ' only row.
        dg_table(0, 1) = Water_Factor
        UpdateHelpArray(dg_table)
    End Sub

End Class
