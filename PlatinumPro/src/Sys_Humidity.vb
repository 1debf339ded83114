' Holds the humidity settings table (command ID 108) for three table versions and moves it between
' a byte buffer, a version-specific settings object and a two-column grid of field-name and value
' rows. InitializeTable must run first: it picks the settings object, sizes the buffer from it and
' loads the exhaust and tunnel fan ID lists that every later fan lookup indexes. CopyData fills or
' reads the object, the grid methods show and edit it, and the update methods write it back. Grid
' treatment values above 1 are one lower whenever no exhaust fan relay is connected.
Imports DalnoMex
''' <summary>
''' Keeps the selected fan in m_objSelectedFanId between calls; CheckValidation changes it and both
''' update methods copy it into the Fan field, so the grid's fan-device cell is never read back
''' directly.
''' </summary>
Public Class Sys_Humidity
    Inherits ConnectDeviceToDeviceTableBaseClass

    ''' <summary>
    ''' Version-1 layout: two byte settings. Each later version inherits the previous one, so a
    ''' version-3 object can be cast to version 2 and the shared fields keep their names.
    ''' </summary>
    Private Class HumidityTreatmentSetPoint

        Public Humidity_Hyst As Byte
        Public Humidity_Below_heat As Byte
    End Class
    Private Class HumidityTreatment_ExtVer2
        Inherits HumidityTreatmentSetPoint
        Public Humidity_Treatment As Byte
        Public Fan As Integer ' In MDT is 1 Byte in CAT getway is integer

    End Class
    ''' <summary>
    ''' Version 3 adds the heater settings; the two Single values are shown through DiffToView and
    ''' stored through DiffToTransmit.
    ''' </summary>
    Private Class HumidityTreatment_ExtVer3
        Inherits HumidityTreatment_ExtVer2
        Public Humidity_diff_for_heat As Single
        Public Humidity_outside_temp_by_heater As Single
        Public Humidity_by_heater As Byte

    End Class
    ''' <summary>
    ''' Declared without a type, so every member access on it is late-bound; the runtime object is
    ''' one of the three classes above, chosen in InitializeTable, and stays Nothing when
    ''' Table_Version is not 1, 2 or 3.
    ''' </summary>
    Private m_structHumidty
    ''' <summary>
    ''' Fan device ID kept across calls: loaded from the Fan field by CopyDataVer2 and CopyDataVer3,
    ''' changed by CheckValidation, and written back to Fan by UpdateStruct and
    ''' UpdateStructFromDataTable.
    ''' </summary>
    Private m_objSelectedFanId As DeviceID
    ''' <summary>
    ''' Device IDs of exhaust and tunnel fan relays; a grid fan-device value is an index into one of
    ''' these lists, and IndexOf maps a stored ID back to that index, giving -1 when the ID is
    ''' absent.
    ''' </summary>
    Private m_intComboListExFan As New List(Of Integer)
    Private m_intComboListTunnelFan As New List(Of Integer)

    Sub New()
        MyBase.New()
        m_intTableCommandID = 108
        _ShowColumnsHeader = False
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Clearing first keeps a repeated initialisation from appending a second copy of each ID
        ' list.
        m_intComboListExFan.Clear()
        m_intComboListTunnelFan.Clear()
        m_intComboListExFan.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay, True))
        m_intComboListTunnelFan.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs(DeviceGroupsNames.TunnelFan, TypeOfIO.Relay, True))
        If Table_Version = 1 Then
            m_structHumidty = New HumidityTreatmentSetPoint
        ElseIf Table_Version = 2 Then
            m_structHumidty = New HumidityTreatment_ExtVer2
        ElseIf Table_Version = 3 Then
            m_structHumidty = New HumidityTreatment_ExtVer3
        End If
        ' The buffer size follows the fields of the chosen object, so it must be computed after
        ' the object is created.
        m_intTotalTableDataSize = Utilities.sizeof(m_structHumidty)
    End Sub

    ''' <summary>
    ''' Dispatches by version; any other version copies nothing.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf Table_Version = 2 Then
            CopyDataVer2(data_direction)
        ElseIf Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If
    End Sub


    ''' <summary>
    ''' Fields are passed to ElementConverterA in this call order, in the given direction, with one
    ''' device_index variable shared by every call.
    ''' </summary>
    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim device_index As Integer = 1
        ElementConverterA(conv_buf, m_structHumidty.Humidity_Hyst, data_direction, device_index)
        ElementConverterA(conv_buf, m_structHumidty.Humidity_Below_heat, data_direction, device_index)

    End Sub

    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim device_index As Integer = 1
        ElementConverterA(conv_buf, m_structHumidty.Humidity_Hyst, data_direction, device_index)
        ElementConverterA(conv_buf, m_structHumidty.Humidity_Below_heat, data_direction, device_index)
        ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment, data_direction, device_index)
        ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan, data_direction, device_index)
        ' Runs in both directions, so after a read the selected fan follows the buffer, and after
        ' a write it is set to the value just sent.
        m_objSelectedFanId.DeviceID = CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan
    End Sub

    Public Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim device_index As Integer = 1
        ' Version 3 passes the two heater Single values first, ahead of the fields shared with
        ' version 2, and Humidity_by_heater between the treatment and the fan, so the call order
        ' differs from the declaration order.
        ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat, data_direction, device_index)
        ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater, data_direction, device_index)
        ElementConverterA(conv_buf, m_structHumidty.Humidity_Hyst, data_direction, device_index)
        ElementConverterA(conv_buf, m_structHumidty.Humidity_Below_heat, data_direction, device_index)
        ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment, data_direction, device_index)
        ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater, data_direction, device_index)
        ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan, data_direction, device_index)
        m_objSelectedFanId.DeviceID = CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan

    End Sub
    ''' <summary>
    ''' Row counts match the rows InsertDataToTableRows adds: band and below-heat, plus treatment
    ''' and fan-device from version 2, plus three heater rows on version 3 for the listed controller
    ''' types.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If Table_Version = 1 Then
            m_intTableTotalRows = 2
        ElseIf Table_Version = 2 Then
            'Corelate to version 2 change. There are 2 extra rows - treatment + select fan
            m_intTableTotalRows = 4
        ElseIf Table_Version = 3 Then
            Select Case m_enumPlatinumType
                Case ControllerType.Platinum_Pro_SE,
                     ControllerType.Platinum_Pro_V3,
                     ControllerType.Platinum_Pro_V4,
                     ControllerType.Platinum_Pro_Vip,
                     ControllerType.Platinum_Pro_Vip_SE
                    m_intTableTotalRows = 7
                Case Else
                    m_intTableTotalRows = 4
            End Select

        End If

    End Sub
    ''' <summary>
    ''' Gives a range only for the outside-temperature and stop-difference rows, DiffToView(-55) to
    ''' DiffToView(55); every other row gets 0 to 0 and an empty message. As a side effect it resets
    ''' the shared validation result to a copy of dt_table with code OK.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim min_value = 0
        Dim max_value As Object = 0
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""


        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OK
        m_objCheckValidationResult.ErrorMsg = ""

        ' Column 0 holds the field name; only the part before the first '.' is used as the key, so
        ' a name with a suffix still matches.
        Select Case CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0)).Split(".")(0)
            Case "SysPar_Hum_OutsideTemp", "SysPar_Hum_DiffToStop"
                m_objNumricMinMaxValue.MaxValue = DiffToView(55)
                m_objNumricMinMaxValue.MinValue = DiffToView(-55)
        End Select

        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Writes the settings into column 1 by fixed row index, so the row order must stay as
    ''' InsertDataToTableRows builds it.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim SelectedFanIndex As Integer

        If Table_Version = 1 Then

            dg_table(0, 1) = m_structHumidty.Humidity_Hyst
            dg_table(1, 1) = m_structHumidty.Humidity_Below_heat

        ElseIf Table_Version = 2 Then

            dg_table(0, 1) = m_structHumidty.Humidity_Hyst
            dg_table(1, 1) = m_structHumidty.Humidity_Below_heat
            ' A stored treatment above 1 is shown one lower when no exhaust fan relay is
            ' connected: stored 3 (tunnel) becomes grid 2, matching the option list PrepareMDT
            ' builds in that case. UpdateStruct adds the 1 back.
            If CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay) = 0 Then
                dg_table(2, 1) = CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment - 1
            Else
                dg_table(2, 1) = CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment
            End If
            ' The fan row shows the position of the selected fan in the list for the stored
            ' treatment: 2 searches the exhaust list, 3 the tunnel list. For treatment 0 or 1 the
            ' index stays 0.
            If CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 2 Then
                SelectedFanIndex = m_intComboListExFan.IndexOf(m_objSelectedFanId.DeviceID)
            End If
            If CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 3 Then
                SelectedFanIndex = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
            End If
            dg_table(3, 1) = SelectedFanIndex
        ElseIf Table_Version = 3 Then
            dg_table(0, 1) = m_structHumidty.Humidity_Hyst
            dg_table(1, 1) = m_structHumidty.Humidity_Below_heat
            If CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay) = 0 Then
                dg_table(2, 1) = CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment - 1
            Else
                dg_table(2, 1) = CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment
            End If
            If CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment = 2 Then
                SelectedFanIndex = m_intComboListExFan.IndexOf(m_objSelectedFanId.DeviceID)
            End If
            If CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment = 3 Then
                SelectedFanIndex = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
            End If
            dg_table(3, 1) = SelectedFanIndex
            ' Heater rows 4 to 6 exist only for these types, the same set SetRowsAndColsNum counts
            ' as 7 rows.
            Select Case m_enumPlatinumType
                Case ControllerType.Platinum_Pro_SE,
                     ControllerType.Platinum_Pro_V3,
                     ControllerType.Platinum_Pro_V4,
                     ControllerType.Platinum_Pro_Vip,
                     ControllerType.Platinum_Pro_Vip_SE
                    dg_table(4, 1) = CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater
                    dg_table(5, 1) = DiffToView(CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater)
                    dg_table(6, 1) = DiffToView(CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat)
            End Select
        End If
        ' Called after every cell is set; CheckValidation later restores rejected cells from
        ' help_array.
        UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Reads grid cells by fixed row index; the fan ID comes from m_objSelectedFanId, not from row
    ''' 3.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        m_structHumidty.Humidity_Hyst = CByte(dg_table(0, 1))
        m_structHumidty.Humidity_Below_heat = CByte(dg_table(1, 1))
        If Table_Version >= 2 Then
            Dim Treatment As Byte
            Treatment = dg_table(2, 1)
            ' Reverses the display shift: with no exhaust fan relay connected, grid 2 becomes
            ' stored 3 (tunnel). The exhaust count is read again here, so it has to be the same as
            ' when the value was shown.
            If Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay) = 0 Then
                CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = Treatment + 1
            Else
                CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = Treatment
            End If
            CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan = m_objSelectedFanId.DeviceID
        End If
        ' Heater fields are written only for the listed types; on other types they keep whatever
        ' CopyData loaded.
        If Table_Version >= 3 Then
            Select Case m_enumPlatinumType
                Case ControllerType.Platinum_Pro_SE,
                     ControllerType.Platinum_Pro_V3,
                     ControllerType.Platinum_Pro_V4,
                     ControllerType.Platinum_Pro_Vip,
                     ControllerType.Platinum_Pro_Vip_SE
                    CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater = CByte(dg_table(4, 1))
                    CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater = DiffToTransmit(dg_table(5, 1))
                    CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat = DiffToTransmit(dg_table(6, 1))
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Checks one edited cell against a copy of the table before the change and returns that copy
    ''' holding the accepted value, or the old value from help_array when rejected. Also updates
    ''' help_array and, for the treatment and fan-device rows, m_objSelectedFanId.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim min_value = 0
        Dim max_value = 0
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OK
        m_objCheckValidationResult.ErrorMsg = ""

        Dim checkDefaultValidationResult As CheckValidErrorCodes
        ' When the base check fails, the cell is put back to its help_array value and the result
        ' is returned before any per-field check below.
        checkDefaultValidationResult = CheckDefaultValidation(value)
        If checkDefaultValidationResult <> CheckValidErrorCodes.OK Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = CType(help_array, Object(,))(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Select Case CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0)).Split(".")(0)
            ' Band accepts 1 to 10; for example 11 gives MinMaxError and the cell keeps its old
            ' value.
            Case "SysPar_Hum_Band".ToString
                min_value = 1
                max_value = 10
                If CheckMinMaxValue(value, min_value, max_value) Then
                    If CType(help_array, Object(,)) IsNot Nothing Then
                        CType(help_array, Object(,))(row_num, col_num) = value 'update help array
                    End If
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                Else
                    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.MinMaxError
                    m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = CType(help_array, Object(,))(row_num, col_num)
                    Return m_objCheckValidationResult
                End If
            ' These rows are accepted without a range check here.
            Case "SysPar_Hum_BelowHeat",
                 "SysPar_Hum_TreatmentByHeater",
                 "SysPar_Hum_OutsideTemp",
                 "SysPar_Hum_DiffToStop"
                If CType(help_array, Object(,)) IsNot Nothing Then
                    CType(help_array, Object(,))(row_num, col_num) = value 'update help array
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                Return m_objCheckValidationResult
            Case "SysPar_Hum_TreatmentDeviceNum"
                ' The row above is the treatment row. A value of 2 selects from the exhaust list
                ' when exhaust fans are connected, and anything else from the tunnel list. The cell
                ' value is used directly as an index into that list.
                Dim isExhaust As Object = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(1)
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                If isExhaust = 2 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay) > 0 Then
                    m_objSelectedFanId.DeviceID = m_intComboListExFan(value)
                Else
                    m_objSelectedFanId.DeviceID = m_intComboListTunnelFan(value)
                End If

                Return m_objCheckValidationResult
            ' The value arrives as a string and is compared to numbers; anything other than 0 to 3
            ' leaves the cell and help_array unchanged and falls through to the final return.
            Case "SysPar_Hum_Treatment"
                Select Case value
                    Case 0, 1
                        If CType(help_array, Object(,)) IsNot Nothing Then
                            CType(help_array, Object(,))(row_num, col_num) = value
                        End If
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                        m_objSelectedFanId.DeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID 'Need to set here as Self changing Combo relates to the other Combo and is not notised by UpdateSelectedDeviceID() event

                    Case 2
                        If CType(help_array, Object(,)) IsNot Nothing Then
                            CType(help_array, Object(,))(row_num, col_num) = value
                        End If
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                        ' Grid value 2 resets the device combo to index 0 and selects the first
                        ' exhaust fan, or the first tunnel fan when no exhaust fan is connected.
                        ' The chosen list must hold at least one fan, otherwise indexing it throws.
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = 0 'Need to set to choose index 0 here as Self changing Combo relates to the other Combo and is not notised by UpdateSelectedDeviceID() event
                        If m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay) = 0 Then
                            m_objSelectedFanId.DeviceID = m_intComboListTunnelFan(CByte(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)))
                        Else
                            m_objSelectedFanId.DeviceID = m_intComboListExFan(CByte(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)))
                        End If
                    ' Grid 3 is treated as tunnel regardless of the exhaust count; PrepareMDT
                    ' lists value 3 only when both groups have relays. The fan-device row resets
                    ' to 0 and the first tunnel fan is selected.
                    Case 3
                        If CType(help_array, Object(,)) IsNot Nothing Then
                            CType(help_array, Object(,))(row_num, col_num) = value
                        End If
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = 0 'Need to set to choose index 0 here as Self changing Combo relates to the other Combo and is not notised by UpdateSelectedDeviceID() event
                        m_objSelectedFanId.DeviceID = m_intComboListTunnelFan(CByte(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)))
                End Select
        End Select
        Return m_objCheckValidationResult
    End Function
    ''' <summary>
    ''' Builds the grid rows in a fixed order, each labelled in column 0 with the field name that
    ''' CheckValidation, GetMinMaxValue and UpdateStructFromDataTable key on, and holding its value
    ''' in column 1.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        Dim SelectedFanIndex As Integer
        With dg_table
            .AddRow()
            .Item(row_num, 0) = "SysPar_Hum_Band"
            .Item(increase(row_num), 1) = m_structHumidty.Humidity_Hyst
            .AddRow()
            .Item(row_num, 0) = "SysPar_Hum_BelowHeat"
            .Item(increase(row_num), 1) = m_structHumidty.Humidity_Below_heat
            ' Versions 2 and 3 add the same treatment and fan-device rows; version 3 then appends
            ' the heater rows for the listed types, giving the 4 or 7 rows SetRowsAndColsNum
            ' counts.
            If Table_Version = 2 Then
                .AddRow()
                .Item(row_num, 0) = "SysPar_Hum_Treatment"
                ' Same display shift and fan-index lookup as in
                ' ConvertDataFromStructureToDataTable.
                If CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay) = 0 Then
                    .Item(increase(row_num), 1) = CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment - 1
                Else
                    .Item(increase(row_num), 1) = CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment
                End If
                If CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 2 Then
                    SelectedFanIndex = m_intComboListExFan.IndexOf(m_objSelectedFanId.DeviceID)
                End If
                If CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 3 Then
                    SelectedFanIndex = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
                End If
                .AddRow()
                .Item(row_num, 0) = "SysPar_Hum_TreatmentDeviceNum"
                .Item(increase(row_num), 1) = SelectedFanIndex
            End If
            If Table_Version >= 3 Then
                .AddRow()
                .Item(row_num, 0) = "SysPar_Hum_Treatment"
                If CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay) = 0 Then
                    .Item(increase(row_num), 1) = CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment - 1
                Else
                    .Item(increase(row_num), 1) = CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment
                End If
                If CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment = 2 Then
                    SelectedFanIndex = m_intComboListExFan.IndexOf(m_objSelectedFanId.DeviceID)
                End If
                If CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_Treatment = 3 Then
                    SelectedFanIndex = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
                End If
                .AddRow()
                .Item(row_num, 0) = "SysPar_Hum_TreatmentDeviceNum"
                .Item(increase(row_num), 1) = SelectedFanIndex

                Select Case m_enumPlatinumType
                    Case ControllerType.Platinum_Pro_SE,
                     ControllerType.Platinum_Pro_V3,
                     ControllerType.Platinum_Pro_V4,
                     ControllerType.Platinum_Pro_Vip,
                     ControllerType.Platinum_Pro_Vip_SE
                        .AddRow()
                        .Item(row_num, 0) = "SysPar_Hum_TreatmentByHeater"
                        .Item(increase(row_num), 1) = CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater
                        .AddRow()
                        .Item(row_num, 0) = "SysPar_Hum_OutsideTemp"
                        .Item(increase(row_num), 1) = DiffToView(CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater)
                        .AddRow()
                        .Item(row_num, 0) = "SysPar_Hum_DiffToStop"
                        .Item(increase(row_num), 1) = DiffToView(CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat)
                End Select
            End If
        End With
    End Sub
    ''' <summary>
    ''' For treatment 0 or 1 the secondary metadata table is cleared and one row for the fan-device
    ''' field is added; for other values it is left as is. On a version-1 table the cast to version
    ''' 2 fails, so the error is logged and False returned.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            Select Case CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment
                Case 0, 1
                    CleanSecondaryMDTTable()
                    AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, "SysPar_Hum_TreatmentDeviceNum")

            End Select
            Return True
        Catch ex As Exception
            WriteErrorToFile("LevelsOfVentilation", "PrepareSecondaryMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Version 1 has no treatment row, so its metadata row is removed. Otherwise the treatment
    ''' row's ListOfValues and LangKey are rebuilt from the relays connected in the fan groups.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            If Table_Version < 2 Then
                RemoveRowMDTByFieldName("SysPar_Hum_Treatment")
            Else
                Dim HumidityTreatmentRow As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_Hum_Treatment")).FirstOrDefault
                Dim listOfValStrBulder As New Text.StringBuilder
                Dim listOfKeyVal As New Text.StringBuilder
                listOfKeyVal.AppendFormat("<ListOfValues>")
                ' With exhaust and tunnel relays the list becomes
                ' 'LangKey_NONE:0;LangKey_Level:1;Exh:2;Tun:3'; tunnel only gives '...;Tun:2';
                ' neither gives just the first two entries.
                listOfValStrBulder.AppendFormat("{0}:{1};", "LangKey_NONE", 0)
                listOfValStrBulder.AppendFormat("{0}:{1};", "LangKey_Level", 1)
                ' Labels are appended as 'key:value' pairs with no separator between appends, e.g.
                ' '<ListOfValues>LangKey_NONE:LangKey_Level:DeviceGroup_ExhaustFan' when only
                ' exhaust relays exist.
                listOfKeyVal.AppendFormat("{0}:{1}", "LangKey_NONE", "LangKey_Level")
                Dim ExhaustFanNums As Int16 = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay)
                Dim TunnelFanNums As Int16 = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.TunnelFan, TypeOfIO.Relay)
                Dim str As String = HumidityTreatmentRow("LangKey").ToString
                ' Keeps the LangKey text before '<ListOfValues>'; if the marker is absent, IndexOf
                ' returns -1, Substring throws and the catch below returns False. A missing
                ' treatment row also throws here.
                str = str.Substring(0, HumidityTreatmentRow("LangKey").IndexOf("<ListOfValues>"))
                If ExhaustFanNums > 0 Then
                    listOfValStrBulder.AppendFormat("{0}:{1};", "Exh", 2)
                    listOfKeyVal.AppendFormat("{0}:{1}", "", "DeviceGroup_ExhaustFan")
                    If TunnelFanNums > 0 Then
                        listOfValStrBulder.AppendFormat("{0}:{1};", "Tun", 3)
                        listOfKeyVal.AppendFormat("{0}:{1}", "", "DeviceGroup_TunnelFan")
                    End If
                Else
                    If TunnelFanNums > 0 Then 'Fan = Tunnel Fan
                        listOfValStrBulder.AppendFormat("{0}:{1};", "Tun", 2)
                        listOfKeyVal.AppendFormat("{0}:{1}", "", "DeviceGroup_TunnelFan")
                        ' With tunnel fans only, the fan-device row's ListOfValues is adjusted
                        ' too: its first entry, up to the first ';', is dropped and every '3'
                        ' character in the rest becomes '2'.
                        Dim NextRow As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_Hum_TreatmentDeviceNum")).FirstOrDefault
                        Dim ListOfValuesNext = CStr(NextRow("ListOfValues"))
                        Dim index As Integer = ListOfValuesNext.IndexOf(";")
                        ListOfValuesNext = ListOfValuesNext.Substring(index + 1, ListOfValuesNext.Length - index - 1)
                        ListOfValuesNext = ListOfValuesNext.Replace("3", "2")
                        NextRow("ListOfValues") = ListOfValuesNext
                    End If
                End If
                ' Drops the trailing ';' left by the last AppendFormat.
                listOfValStrBulder = listOfValStrBulder.Remove(listOfValStrBulder.Length - 1, 1)
                HumidityTreatmentRow("ListOfValues") = listOfValStrBulder.ToString
                ' The same rebuilt text goes to both LangKey and MobileLangKey.
                HumidityTreatmentRow("LangKey") = str + listOfKeyVal.ToString
                HumidityTreatmentRow("MobileLangKey") = str + listOfKeyVal.ToString

            End If
            Return True
        Catch ex As Exception
            WriteErrorToFile("Sys_Humidity", "PrepareMDT", 0, 0, ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same mapping as UpdateStruct, but each value is found by field name, so row order does not
    ''' matter. Any exception is logged and swallowed, and fields assigned before it keep their new
    ''' values.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        Try
            m_structHumidty.Humidity_Hyst = CByte(GetValueFromGridByName(dg_table, "SysPar_Hum_Band"))
            m_structHumidty.Humidity_Below_heat = CByte(GetValueFromGridByName(dg_table, "SysPar_Hum_BelowHeat"))
            If Table_Version >= 2 Then
                Dim Treatment = GetValueFromGridByName(dg_table, "SysPar_Hum_Treatment")
                If Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupsNames.ExhaustFan, TypeOfIO.Relay) = 0 Then
                    CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = Treatment + 1
                Else
                    CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = Treatment
                End If
                CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan = m_objSelectedFanId.DeviceID
            End If
            If Table_Version >= 3 Then
                Select Case m_enumPlatinumType
                    Case ControllerType.Platinum_Pro_SE,
                         ControllerType.Platinum_Pro_V3,
                         ControllerType.Platinum_Pro_V4,
                         ControllerType.Platinum_Pro_Vip,
                         ControllerType.Platinum_Pro_Vip_SE
                        CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater = GetValueFromGridByName(dg_table, "SysPar_Hum_TreatmentByHeater")
                        CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_Hum_OutsideTemp"))
                        CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_Hum_DiffToStop"))
                End Select
            End If
        Catch ex As Exception
            WriteErrorToFile("Sys_Humidity", "UpdateStructFromDataTable", 0, 0, ex.ToString)
        End Try

    End Sub
End Class
