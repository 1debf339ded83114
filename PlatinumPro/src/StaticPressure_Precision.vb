' Edits the controller's static-pressure settings (table command hex 2A) as eleven grid rows in
' column 1, with three title rows after them. CopyData moves m_structStaticPressure to or from
' conv_buf in a fixed field order. ConvertDataFromStructureToDataTable shows the fields in the
' grid through PressureToView, and UpdateStruct writes grid values back through
' PressureToTransmit. While the user edits, GetMinMaxValue and CheckValidation keep each alarm on
' the outer side of its target, using help_array to restore rejected cells. The table is disabled
' when the pressure unit is DONT_CARE_PRESSURE_UNITS.
Imports DalnoMex

Public Class StaticPressure_Precision

    Inherits cPlatinumProTable

    Public Sub New()

        MyBase.New()

        Me.m_intTableCommandID = &H2A
        _ShowColumnsHeader = False
        enable_send_to = True
        ' Rows 11 to 13 follow the eleven parameter rows 0 to 10, which gives the 14 rows set in
        ' SetRowsAndColsNum.
        Me.m_listIntTitleRows.AddRange(New Integer() {11, 12, 13})
    End Sub

    ''' <summary>
    ''' Filled by CopyData on receive or by UpdateStruct from the grid, and read by CopyData on send
    ''' and by ConvertDataFromStructureToDataTable.
    ''' </summary>
    Private m_structStaticPressure As StaticPressure_Struct

    ''' <summary>
    ''' Each value is a grid row index, used as the row in AddData, as the dg_table and dt_table
    ''' row, and as the row_num matched in the Select Case blocks.
    ''' </summary>
    Private Enum StaticPressureParams As Byte

        MIN_VENT_STATIC_PRESSURE_AT_LOW_TEMPERATURE = 0
        MIN_VENT_STATIC_PRESSURE_AT_HI_TEMPERATURE = 1
        MIN_VENT_LOW_STATIC_PRESSURE_ALARM = 2
        MIN_VENT_HI_STATIC_PRESSURE_ALARM = 3
        MIN_VENT_STATIC_PRESSURE_BAND = 4
        TUNNEL_STATIC_PRESSURE_TARGET = 5
        TUNNEL_LOW_STATIC_PRESSURE_ALARM = 6
        TUNNEL_HI_STATIC_PRESSURE_ALARM = 7
        TUNNEL_STATIC_PRESSURE_BAND = 8
        ATTIC_STATIC_PRESSURE_TARGET = 9
        ATTIC_STATIC_PRESSURE_BAND = 10
    End Enum
    ''' <summary>
    ''' Returns a language key naming the reason when no pressure unit is chosen, and an empty
    ''' string for any other unit.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String

        If Me.m_objProgramSetup.PressureUnit = PressureUnits.DONT_CARE_PRESSURE_UNITS Then

            Return "LangKey_StaticPressureDisabled"
        Else

            Return String.Empty
        End If
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Every ElementConverterA call is given the same index, starting at 1, so the order of the
        ' calls below sets the order of the fields in conv_buf.
        Dim index As Integer = 1

        If data_direction = DataDirection.Receive Then

            ' Reset only before receiving, ahead of the fields being overwritten from the buffer;
            ' on send the current values go out unchanged.
            Me.m_structStaticPressure.Initialize()
        End If

        ' The attic target is first in the buffer, although it is near the end of the grid.
        Utilities.ElementConverterA(conv_buf, m_structStaticPressure.attic, data_direction, index)


        ' Element 0 of each pair is the minimum-ventilation value and element 1 the tunnel value,
        ' as the grid mapping shows. High_Temp(1) has no grid row, so it only passes through this
        ' method.
        Utilities.ElementConverterA(conv_buf, m_structStaticPressure.Low_Temp(0), data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structStaticPressure.Low_Temp(1), data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structStaticPressure.High_Temp(0), data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structStaticPressure.High_Temp(1), data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structStaticPressure.Low_Alarm(0), data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structStaticPressure.Low_Alarm(1), data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structStaticPressure.High_Alarm(0), data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structStaticPressure.High_Alarm(1), data_direction, index)

        ' Every element of Banb is converted, however many there are. The grid uses index 0 for
        ' minimum ventilation, 1 for tunnel and 2 for attic.
        For i As Int16 = 0 To Me.m_structStaticPressure.Banb.Length - 1

            Utilities.ElementConverterA(conv_buf, m_structStaticPressure.Banb(i), data_direction, index)

        Next
    End Sub


    Public Overrides Sub SetRowsAndColsNum()

        ' Column 0 has no data; every value is read and written in column 1.
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 14
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' Values are stored in transmit form and converted to the display unit here; UpdateStruct
        ' applies the reverse conversion.
        dg_table.AddData(PressureToView(m_structStaticPressure.Low_Temp(0)), StaticPressureParams.MIN_VENT_STATIC_PRESSURE_AT_LOW_TEMPERATURE, 1)
        dg_table.AddData(PressureToView(m_structStaticPressure.High_Temp(0)), StaticPressureParams.MIN_VENT_STATIC_PRESSURE_AT_HI_TEMPERATURE, 1)
        dg_table.AddData(PressureToView(m_structStaticPressure.Low_Alarm(0)), StaticPressureParams.MIN_VENT_LOW_STATIC_PRESSURE_ALARM, 1)
        dg_table.AddData(PressureToView(m_structStaticPressure.High_Alarm(0)), StaticPressureParams.MIN_VENT_HI_STATIC_PRESSURE_ALARM, 1)
        dg_table.AddData(PressureToView(m_structStaticPressure.Banb(0)), StaticPressureParams.MIN_VENT_STATIC_PRESSURE_BAND, 1)

        ' The tunnel target is kept in Low_Temp(1), the same slot used for the minimum-ventilation
        ' low-temperature target at index 0.
        dg_table.AddData(PressureToView(m_structStaticPressure.Low_Temp(1)), StaticPressureParams.TUNNEL_STATIC_PRESSURE_TARGET, 1)
        dg_table.AddData(PressureToView(m_structStaticPressure.Low_Alarm(1)), StaticPressureParams.TUNNEL_LOW_STATIC_PRESSURE_ALARM, 1)
        dg_table.AddData(PressureToView(m_structStaticPressure.High_Alarm(1)), StaticPressureParams.TUNNEL_HI_STATIC_PRESSURE_ALARM, 1)
        dg_table.AddData(PressureToView(m_structStaticPressure.Banb(1)), StaticPressureParams.TUNNEL_STATIC_PRESSURE_BAND, 1)

        dg_table.AddData(PressureToView(m_structStaticPressure.attic), StaticPressureParams.ATTIC_STATIC_PRESSURE_TARGET, 1)
        dg_table.AddData(PressureToView(m_structStaticPressure.Banb(2)), StaticPressureParams.ATTIC_STATIC_PRESSURE_BAND, 1)

        ' Called only after all eleven rows are filled, so the base class sees the complete table.
        MyBase.UpdateHelpArray(dg_table)
    End Sub


    ''' <summary>
    ''' Each cell is read as Single and converted to transmit form. High_Temp(1) is never written
    ''' here, so it keeps the value last received. AbortTransmit is left as the caller passed it.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        m_structStaticPressure.Low_Temp(0) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.MIN_VENT_STATIC_PRESSURE_AT_LOW_TEMPERATURE, 1))), Single)
        m_structStaticPressure.High_Temp(0) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.MIN_VENT_STATIC_PRESSURE_AT_HI_TEMPERATURE, 1))), Single)
        m_structStaticPressure.Low_Alarm(0) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.MIN_VENT_LOW_STATIC_PRESSURE_ALARM, 1))), Single)
        m_structStaticPressure.High_Alarm(0) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.MIN_VENT_HI_STATIC_PRESSURE_ALARM, 1))), Single)
        m_structStaticPressure.Banb(0) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.MIN_VENT_STATIC_PRESSURE_BAND, 1))), Single)

        m_structStaticPressure.Low_Temp(1) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.TUNNEL_STATIC_PRESSURE_TARGET, 1))), Single)

        m_structStaticPressure.Low_Alarm(1) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.TUNNEL_LOW_STATIC_PRESSURE_ALARM, 1))), Single)
        m_structStaticPressure.High_Alarm(1) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.TUNNEL_HI_STATIC_PRESSURE_ALARM, 1))), Single)
        m_structStaticPressure.Banb(1) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.TUNNEL_STATIC_PRESSURE_BAND, 1))), Single)

        m_structStaticPressure.attic = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.ATTIC_STATIC_PRESSURE_TARGET, 1))), Single)
        m_structStaticPressure.Banb(2) = CType(PressureToTransmit(CSng(dg_table(StaticPressureParams.ATTIC_STATIC_PRESSURE_BAND, 1))), Single)

    End Sub

    ''' <summary>
    ''' The limits start at 0 to 0 with no message, and that range is returned for any row the
    ''' Select does not match, such as the title rows. Limits for fixed values are converted from
    ''' transmit form, while limits taken from other rows use the grid values directly, since those
    ''' are already in display units.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        Me.m_objNumricMinMaxValue.MaxValue = CStr((0))
        Me.m_objNumricMinMaxValue.MinValue = CStr((0))
        Me.m_objNumricMinMaxValue.Message = ""

        Select Case row_num

            Case StaticPressureParams.MIN_VENT_STATIC_PRESSURE_AT_LOW_TEMPERATURE, _
                StaticPressureParams.MIN_VENT_STATIC_PRESSURE_AT_HI_TEMPERATURE, _
                StaticPressureParams.TUNNEL_STATIC_PRESSURE_TARGET, _
                StaticPressureParams.ATTIC_STATIC_PRESSURE_TARGET

                ' Targets range from 0 to 102 in transmit form, converted to the display unit.
                Me.m_objNumricMinMaxValue.MaxValue = CStr(PressureToView(102.0F))
                Me.m_objNumricMinMaxValue.MinValue = CStr(PressureToView(0))

            Case StaticPressureParams.MIN_VENT_LOW_STATIC_PRESSURE_ALARM

                ' The low alarm may not exceed the lower of the two targets. For example, with
                ' targets 20 and 30 the low alarm can be at most 20.
                Me.m_objNumricMinMaxValue.MaxValue = CStr(Math.Min(Convert.ToSingle(dt_table.Rows(0)(col_num)), Convert.ToSingle(dt_table.Rows(1)(col_num))))
                Me.m_objNumricMinMaxValue.MinValue = CStr(PressureToView(0))

            Case StaticPressureParams.MIN_VENT_HI_STATIC_PRESSURE_ALARM

                Me.m_objNumricMinMaxValue.MaxValue = CStr(PressureToView(102.0F))
                ' The high alarm must be at least the higher of the two targets. With targets 20
                ' and 30 its minimum is 30.
                Me.m_objNumricMinMaxValue.MinValue = CStr(Math.Max(Convert.ToSingle(dt_table.Rows(0)(col_num)), Convert.ToSingle(dt_table.Rows(1)(col_num))))

            Case StaticPressureParams.MIN_VENT_STATIC_PRESSURE_BAND, _
                StaticPressureParams.TUNNEL_STATIC_PRESSURE_BAND, _
                StaticPressureParams.ATTIC_STATIC_PRESSURE_BAND

                Me.m_objNumricMinMaxValue.MaxValue = CStr(PressureToView(102.0F))
                ' Bands have a raw minimum of 5 rather than 0.
                Me.m_objNumricMinMaxValue.MinValue = CStr(PressureToView(5.0F))

            Case StaticPressureParams.TUNNEL_LOW_STATIC_PRESSURE_ALARM

                ' The tunnel low alarm may not exceed the tunnel target cell.
                Me.m_objNumricMinMaxValue.MaxValue = CStr(dt_table.Rows(StaticPressureParams.TUNNEL_STATIC_PRESSURE_TARGET)(col_num))
                Me.m_objNumricMinMaxValue.MinValue = CStr(PressureToView(0))

            Case StaticPressureParams.TUNNEL_HI_STATIC_PRESSURE_ALARM

                Me.m_objNumricMinMaxValue.MaxValue = CStr(PressureToView(102.0F))
                ' For example, with tunnel target 25 and low alarm 10, the high alarm must be at
                ' least 25.
                Me.m_objNumricMinMaxValue.MinValue = CStr(Math.Max(Convert.ToSingle(dt_table.Rows(StaticPressureParams.TUNNEL_STATIC_PRESSURE_TARGET)(col_num)), _
                                                                 Convert.ToSingle(dt_table.Rows(StaticPressureParams.TUNNEL_LOW_STATIC_PRESSURE_ALARM)(col_num))))

        End Select

        Return Me.m_objNumricMinMaxValue


    End Function


    ''' <summary>
    ''' Changes are made on a copy of the table as it was before the edit, and the same member
    ''' result object is reused and returned on every call.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Me.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        Me.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Success
        Me.m_objCheckValidationResult.ErrorMsg = ""

        Dim default_validation_result As CheckValidErrorCodes = MyBase.CheckDefaultValidation(value)

        ' When the base check fails, the copy is returned with no change to the edited cell.
        If default_validation_result <> CheckValidErrorCodes.Success Then

            Return Me.m_objCheckValidationResult
        End If

        ' Empty input puts back the cell's previous value from help_array.
        If value.ToString() = "" Then

            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return Me.m_objCheckValidationResult

        End If

        ' Both tests are always evaluated, and input that fails either one is treated like empty
        ' input.
        If Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then

            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return Me.m_objCheckValidationResult
        End If

        ' Changing a target drags the alarms with it so that low alarm ≤ target ≤ high alarm. For
        ' example, with a low alarm of 10, entering a target of 8 sets the low alarm to 8. The
        ' attic target has no alarms, so it falls through.
        Select Case row_num

            Case StaticPressureParams.MIN_VENT_STATIC_PRESSURE_AT_LOW_TEMPERATURE, StaticPressureParams.MIN_VENT_STATIC_PRESSURE_AT_HI_TEMPERATURE

                ' Each minimum-ventilation target is compared only with the alarm cells and not
                ' with the other target, whereas GetMinMaxValue limits the alarms against both
                ' targets.
                If Convert.ToSingle(value) < Convert.ToSingle(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(StaticPressureParams.MIN_VENT_LOW_STATIC_PRESSURE_ALARM)(col_num)) Then

                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(StaticPressureParams.MIN_VENT_LOW_STATIC_PRESSURE_ALARM)(col_num) = value
                    help_array(StaticPressureParams.MIN_VENT_LOW_STATIC_PRESSURE_ALARM, col_num) = value
                End If

                If Convert.ToSingle(value) > Convert.ToSingle(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(StaticPressureParams.MIN_VENT_HI_STATIC_PRESSURE_ALARM)(col_num)) Then

                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(StaticPressureParams.MIN_VENT_HI_STATIC_PRESSURE_ALARM)(col_num) = value
                    help_array(StaticPressureParams.MIN_VENT_HI_STATIC_PRESSURE_ALARM, col_num) = value
                End If

            Case StaticPressureParams.TUNNEL_STATIC_PRESSURE_TARGET

                If Convert.ToSingle(value) < Convert.ToSingle(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(StaticPressureParams.TUNNEL_LOW_STATIC_PRESSURE_ALARM)(col_num)) Then

                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(StaticPressureParams.TUNNEL_LOW_STATIC_PRESSURE_ALARM)(col_num) = value
                    help_array(StaticPressureParams.TUNNEL_LOW_STATIC_PRESSURE_ALARM, col_num) = value
                End If

                If Convert.ToSingle(value) > Convert.ToSingle(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(StaticPressureParams.TUNNEL_HI_STATIC_PRESSURE_ALARM)(col_num)) Then

                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(StaticPressureParams.TUNNEL_HI_STATIC_PRESSURE_ALARM)(col_num) = value
                    help_array(StaticPressureParams.TUNNEL_HI_STATIC_PRESSURE_ALARM, col_num) = value
                End If
        End Select

        ' An accepted value is stored in both the copy and help_array, so a later empty or invalid
        ' entry in this cell falls back to it.
        Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        help_array(row_num, col_num) = value
        Return Me.m_objCheckValidationResult

    End Function


End Class
