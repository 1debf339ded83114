' Holds one bird-weight settings record for table command 218 and moves it between the shared
' buffer conv_buf, the record fields and a two-column grid. CopyData reads or writes the record.
' ConvertDataFromStructureToDataTable fills the grid and snapshots it into help_array.
' CheckValidation checks each edit against that snapshot, and UpdateStruct writes the grid back
' into the record. The global selector AsBroBre chooses between a one-row broiler layout showing
' Offset and a four-row breeder layout showing female and male curve offsets and curves, so
' PrepareMDT and SetRowsAndColsNum must agree with that choice. Weights are kept in the record at
' 1000 times the value handed to WeightToView.
Imports System.Data.DataTable
Imports DalnoMex

Public Class Sys_BirdWeightBreAsBro
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Single record instance shared by every method, so its fields keep their values between a
    ''' read from conv_buf and the next write.
    ''' </summary>
    Private Sys_BirdWeigh As SysBirdWeightBreAsBro

#Region "Structure"

    ''' <summary>
    ''' Offsets are Single values kept at 1000 times the grid value, while the two curves are Byte
    ''' codes copied to and from the grid unchanged.
    ''' </summary>
    Private Structure SysBirdWeightBreAsBro

        Dim Offset As Single
        Dim FemaleCurveOffset As Single
        Dim MaleCurveOffset As Single
        Dim FemaleCurve As Byte
        Dim MaleCurve As Byte
        ''' <summary>
        ''' Only CopyData moves this field and no other shown method reads or sets it, yet it still
        ''' takes its place in the buffer sequence.
        ''' </summary>
        Dim DummyInt As Short

    End Structure

#End Region

    ''' <summary>
    ''' Gives outside code direct access to the broiler Offset field without going through the grid.
    ''' </summary>
    Property Offset_BirdCurve As Single

        Get

            Return Sys_BirdWeigh.Offset

        End Get

        Set(value As Single)

            Sys_BirdWeigh.Offset = value

        End Set

    End Property

    ''' <summary>
    ''' Command 218 identifies this table; column headers are hidden and enable_send_to is turned
    ''' on.
    ''' </summary>
    Public Sub New()

        m_intTableCommandID = 218
        _ShowColumnsHeader = False
        enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        ' All six calls share this one position, which starts one before TableShowOrderStartNum,
        ' so the order of the calls below fixes the field order in conv_buf in both directions.
        Dim point As Integer = TableShowOrderStartNum - 1
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.Offset, data_direction, point)
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.FemaleCurveOffset, data_direction, point)
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.MaleCurveOffset, data_direction, point)
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.FemaleCurve, data_direction, point)
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.MaleCurve, data_direction, point)
        Utilities.ElementConverterA(conv_buf, Sys_BirdWeigh.DummyInt, data_direction, point)

    End Sub

    ''' <summary>
    ''' Trims rows from the table definition before display, and returns False after logging only if
    ''' a removal throws.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean

        Dim bRes As Boolean

        Try


            Select Case AsBroBre


                ' The broiler layout shows only the Offset row, so all four breeder rows go, and
                ' the auto row goes too when the scale mode is Off.
                Case AsBroBreSelector.BroilerOnly 'Broiler only

                    'remove breeder rows
                    RemoveRowMDTByFieldName("BirdWeightBreederFemaleOffset")
                    RemoveRowMDTByFieldName("BirdWeightBreederFemaleCurve")
                    RemoveRowMDTByFieldName("BirdWeightBreederMaleOffset")
                    RemoveRowMDTByFieldName("BirdWeightBreederMaleCurve")

                    'remove row if not manual mode
                    If ScaleModeBro = ScaleModeBro.Off Then

                        RemoveRowMDTByFieldName("BirdWeightBroiler_SetAuto")
                    End If

                ' The breeder layout never shows the broiler auto row, and with the custom curve
                ' chosen the four curve rows are removed as well; any other AsBroBre value removes
                ' nothing.
                Case AsBroBreSelector.BreederOnly 'Breeder only

                    'if manual mode - remove from manual row
                    RemoveRowMDTByFieldName("BirdWeightBroiler_SetAuto")

                    'if Custom curve, remove from Custom curve (Female,Female curve offset/Male,Male curve offset)
                    If CurveSelectorBre = CurveSelectorBre.Custom Then

                        RemoveRowMDTByFieldName("BirdWeightBreederFemaleOffset")
                        RemoveRowMDTByFieldName("BirdWeightBreederFemaleCurve")
                        RemoveRowMDTByFieldName("BirdWeightBreederMaleOffset")
                        RemoveRowMDTByFieldName("BirdWeightBreederMaleCurve")

                    End If


            End Select

            bRes = True

        Catch ex As Exception
            Utilities.WriteErrorToFile("Set Bird Weight ", "PrepareMDT", CInt(m_intControllerID), m_intTableCommandID, ex.ToString())
            bRes = False

        End Try

        Return bRes

    End Function

#Region "Table"

    ''' <summary>
    ''' The row count must match the layout ConvertDataFromStructureToDataTable fills: one row for
    ''' broiler only and four for every other selector value, with labels in column 0 and values in
    ''' column 1.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        Select Case AsBroBre

            Case AsBroBreSelector.BroilerOnly 'Broiler
                m_intTableTotalRows = 1

            Case Else 'Breeder
                m_intTableTotalRows = 4

        End Select

        m_intTableTotalColumns = 2


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        Select Case AsBroBre

            Case 0 'Broiler

                'W before growing
                If ScaleModeBro = ScaleModeBro.Off Then
                    ' With the scale mode Off the value cell shows the text N/A instead of a
                    ' weight, and UpdateStruct then leaves Offset untouched.
                    dg_table.AddData("N/A", 0, 1)
                Else
                    ' Example: a stored Offset of 1500 reaches WeightToView as 1.5.
                    dg_table.AddData(WeightToView(Sys_BirdWeigh.Offset / 1000, False), 0, 1)
                End If

            ' Rows 0 and 2 reuse the same offset label key, and rows 1 and 3 the same curve label
            ' key; female values come first, then male.
            Case Else 'breeder/as broiler

                'Female 
                dg_table(0, 0) = "SysBirdWeightRow0"
                dg_table(1, 0) = "SysBirdWeightRow1"
                dg_table(2, 0) = "SysBirdWeightRow0"
                dg_table(3, 0) = "SysBirdWeightRow1"

                dg_table(0, 1) = WeightToView(Sys_BirdWeigh.FemaleCurveOffset / 1000, False)
                dg_table(1, 1) = Sys_BirdWeigh.FemaleCurve

                dg_table(2, 1) = WeightToView(Sys_BirdWeigh.MaleCurveOffset / 1000, False)
                dg_table(3, 1) = Sys_BirdWeigh.MaleCurve

        End Select

        ' This snapshot lets CheckValidation put back the last accepted value when an edit is
        ' rejected.
        UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Select Case AsBroBre

            Case 0 'Broiler

                If ScaleModeBro <> ScaleModeBro.Off Then
                    ' Example: a cell of 1.5 becomes 1500 before WeightToTransmit; in Off mode the
                    ' cell holds N/A, which is why it is not read.
                    Sys_BirdWeigh.Offset = WeightToTransmit(CSng(dg_table(0, 1) * 1000))
                End If

            Case Else 'breeder/as broiler

                Sys_BirdWeigh.FemaleCurveOffset = WeightToTransmit(CSng(dg_table(0, 1) * 1000))
                ' Curve cells are assigned straight to Byte fields, so the cell must convert to a
                ' whole number from 0 to 255.
                Sys_BirdWeigh.FemaleCurve = dg_table(1, 1)

                Sys_BirdWeigh.MaleCurveOffset = WeightToTransmit(CSng(dg_table(2, 1) * 1000))
                Sys_BirdWeigh.MaleCurve = dg_table(3, 1)

        End Select


    End Sub

    ''' <summary>
    ''' Works on a copy of the previous table data, and the returned copy holds either the new value
    ''' or the last accepted one from help_array.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim MinVal As Object = 0
        Dim MaxVal As Object = 0
        Dim objTempNumricMinMaxValueObject As New NumricMinMaxValueObject


        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        Dim default_check_result As CheckValidErrorCodes = MyBase.CheckDefaultValidation(value)
        If (default_check_result <> CheckValidErrorCodes.NO_ERROR) Then

            ' Failing the base check restores the last accepted value but leaves ErrorCode at
            ' NO_ERROR.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (help_array(row_num, col_num))
            Return m_objCheckValidationResult
        End If

        Select Case AsBroBre

            Case AsBroBreSelector.BroilerOnly 'Broiler only, min max for broiler

                ' The broiler offset and the breeder curve offsets share the limits
                ' WeightToView(-2) to WeightToView(2).
                MinVal = WeightToView(-2)
                MaxVal = WeightToView(2)

            Case Else
                Select Case row_num

                    'min/max validation
                    Case 0, 2 'Curve offset
                        MinVal = WeightToView(-2)
                        MaxVal = WeightToView(2)

                    Case Else
                        ' Curve rows (1 and 3) skip the range check and are accepted as entered.
                        help_array(row_num, col_num) = value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (value)
                        Return m_objCheckValidationResult

                End Select

        End Select

        '---Min/Max validation---'
        If Utilities.CheckMinMaxValue(value, MinVal, MaxVal) Then
            ' Only accepted values update help_array, so it keeps tracking the last good value for
            ' each cell.
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (value)

        Else 'out of range: return old value
            ' A rejected value puts the help_array value back in the cell and leaves help_array as
            ' it was.
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Warning_Reset_Value
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If


        Return m_objCheckValidationResult


    End Function

#End Region

End Class
