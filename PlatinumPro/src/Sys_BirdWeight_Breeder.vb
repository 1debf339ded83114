' Holds the breeder bird-weight record for table command 152 and moves it between conv_buf, the
' record and a fixed four-row, two-column grid. CopyData reads or writes the four fields in order.
' ConvertDataFromStructureToDataTable fills the grid and snapshots it into help_array,
' CheckValidation accepts or reverts each edit against that snapshot, and UpdateStruct writes the
' grid back. Curve offsets are stored at 1000 times the value shown, and curves are Byte codes.
Imports System
Imports System.Resources
Imports System.Data.DataTable
Imports DalnoMex

Public Class Sys_BirdWeight_Breeder
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Numeric codes for the female curve field, with 0 for the custom curve.
    ''' </summary>
    Private Enum FemaleCurve
        Custom_Female = 0
        Cobb500FFDarkOut_Female = 1
        Cobb500FFDarkOpenSided_Female = 2
        Cobb500FFSlowDark_Female = 3
        Cobb500FFSlowOpen_Female = 4
        Cobb700_Female = 5
        Ross708F = 6

    End Enum
    ''' <summary>
    ''' Numeric codes for the male curve field, with 0 for the custom curve.
    ''' </summary>
    Private Enum MaleCurve
        Custom_Male = 0
        CobbMV = 1
        Ross708M = 2

    End Enum
    Private Sys_BirdWeigh As SysBirdWeightBre

#Region "Structure"

    Private Structure SysBirdWeightBre
        Dim FemaleCurveOffset As Single
        Dim MaleCurveOffset As Single
        Dim FemaleCurve As Byte
        Dim MaleCurve As Byte
    End Structure

#End Region

    Public Sub New()
        m_intTableCommandID = 152
        enable_send_to = True
        _ShowColumnsHeader = False
    End Sub


    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' The four calls share this position, so their order (female offset, male offset, female
        ' curve, male curve) sets the buffer layout, which differs from the grid row order.
        Dim point As Integer = TableShowOrderStartNum - 1
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.FemaleCurveOffset, data_direction, point)
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.MaleCurveOffset, data_direction, point)
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.FemaleCurve, data_direction, point)
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.MaleCurve, data_direction, point)

    End Sub
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        ' The layout is fixed regardless of any selector: rows 0 and 1 hold the female values and
        ' rows 2 and 3 the male values.
        m_intTableTotalRows = 4

    End Sub




    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean

        Dim bRes As Boolean

        Try

            ' With the custom curve selected all four rows are removed from the table definition,
            ' otherwise none are; an exception is logged and gives False.
            If CurveSelectorBre = CurveSelectorBre.Custom Then
                RemoveRowMDTByFieldName("BirdWeightBreederFemaleOffset")
                RemoveRowMDTByFieldName("BirdWeightBreederFemaleCurve")
                RemoveRowMDTByFieldName("BirdWeightBreederMaleOffset")
                RemoveRowMDTByFieldName("BirdWeightBreederMaleCurve")
            End If


            bRes = True

        Catch ex As Exception
            Utilities.WriteErrorToFile("Set Bird Weight ", "PrepareMDT", CInt(m_intControllerID), m_intTableCommandID, ex.ToString())
            bRes = False

        End Try

        Return bRes

    End Function


#Region "DATA_TABLE"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        dg_table(0, 0) = "SysBirdWeightRow0"
        dg_table(1, 0) = "SysBirdWeightRow1"

        ' Example: a stored offset of -500 is passed to WeightToView as -0.5.
        dg_table(0, 1) = WeightToView(Sys_BirdWeigh.FemaleCurveOffset / 1000, False)
        dg_table(1, 1) = Sys_BirdWeigh.FemaleCurve

        dg_table(2, 0) = "SysBirdWeightRow0"
        dg_table(3, 0) = "SysBirdWeightRow1"

        dg_table(2, 1) = WeightToView(Sys_BirdWeigh.MaleCurveOffset / 1000, False)
        dg_table(3, 1) = Sys_BirdWeigh.MaleCurve


        ' help_array keeps this snapshot so that CheckValidation can restore a rejected entry.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Reverses the display scaling, so a cell of -0.5 becomes -500 before WeightToTransmit.
        Sys_BirdWeigh.FemaleCurveOffset = WeightToTransmit(CSng(dg_table(0, 1) * 1000))
        ' This is a Byte assignment, so the curve cell must hold a whole number from 0 to 255.
        Sys_BirdWeigh.FemaleCurve = dg_table(1, 1)

        Sys_BirdWeigh.MaleCurveOffset = WeightToTransmit(CSng(dg_table(2, 1) * 1000))
        Sys_BirdWeigh.MaleCurve = dg_table(3, 1)


    End Sub

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim MinVal As Object = 0
        Dim MaxVal As Object = 0
        Dim objTempNumricMinMaxValueObject As New NumricMinMaxValueObject

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        Dim default_check_result As CheckValidErrorCodes = MyBase.CheckDefaultValidation(value)
        If (default_check_result <> CheckValidErrorCodes.NO_ERROR) Then

            ' A failed base check restores the previous value while ErrorCode stays NO_ERROR.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (help_array(row_num, col_num))
            Return m_objCheckValidationResult
        End If


        Select Case row_num

            'min/max validation
            Case 0, 2 'Curve offset
                ' Only the offset rows are range-checked, between WeightToView(-2) and
                ' WeightToView(2).
                MinVal = WeightToView(-2)
                MaxVal = WeightToView(2)

            Case Else
                ' Curve rows are accepted without limits and recorded in help_array.
                help_array(row_num, col_num) = value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (value)
                Return m_objCheckValidationResult

        End Select

        '---Min/Max validation---'
        If Utilities.CheckMinMaxValue(value, MinVal, MaxVal) Then
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (value)

        Else 'out of range: return old value
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Warning_Reset_Value
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            ' When the value is out of range, the cell returns to its last accepted value and
            ' help_array is not changed.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If


        Return m_objCheckValidationResult

    End Function

#End Region

End Class
