' Maps the controller's emergency relay table between its raw byte buffer and an editable grid.
' CopyDataForReceive decodes each fixed-size record into a TableRowData kept in
' m_listStructRowsData. While decoding, it resolves the device name and a relay group, and the
' group decides which cells are shown, the diff's sign and the allowed ranges. CopyDataForTransmit
' writes the same fields back in the same order. The grid, range and validation methods index that
' list by row and load the chosen row into the shared m_structRowsData field, which the group-test
' helpers read. InitializeTable must run first, because it sizes the table and fills the
' group-name lists.
Imports System.Runtime.InteropServices
Imports DalnoMex

Public Class EmergencySetting
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Group of a row's device. NONE marks rows with no device, and OTHER covers any device not
    ''' named in the HEAT, FAN or COOL lists. CLIMATE is only a key for the combined name list and
    ''' is never assigned to a row.
    ''' </summary>
    Private Enum RelayGroup
        NONE
        FAN
        HEAT
        COOL
        CLIMATE
        OTHER
    End Enum

    ''' <summary>
    ''' One controller record. CopyDataForReceive and CopyDataForTransmit convert its fields in this
    ''' declaration order. Its size, taken through Utilities.sizeof, sets the record size used to
    ''' size the whole table.
    ''' </summary>
    Structure structEmergencySetting
        Dim mDeviceID As Integer
        Dim mDiff As Single
        Dim mRelayNumber As Short
        Dim mDay As Short
        Dim mSlotNumber As Byte
        Dim mOperation As Byte
    End Structure

    ''' <summary>
    ''' Per-row view state: the raw record plus strings built for display. NonConvertDiff keeps the
    ''' diff exactly as received, before DiffToView and any heat sign flip, and it is the diff that
    ''' gets transmitted.
    ''' </summary>
    Private Structure TableRowData
        Dim EmergencyData As structEmergencySetting
        Dim mRelayGroup As RelayGroup
        Dim DeviceName As String
        Dim DisplayName As String
        Dim mDay As String
        Dim mOperate As String
        Dim NonConvertDiff As Single
    End Structure

    Private Const RELAY_COLUMN As Byte = 1
    Private Const DEVICE_NAME_COLUMN As Byte = 0
    Private Const DIFF_COLUMN As Byte = 2
    Private Const DAY_COLUMN As Byte = 3
    Private Const OPERATE_COLUMN As Byte = 4
    Private Const OPERATE_TYPE_COLUMN As Byte = 5

    Private Const SLOT_COLUMN As Byte = 2
    Private Const BOX_COLUMN As Byte = 1
    Private Const TOTAL_COLUMNS As Byte = 6

    ''' <summary>
    ''' One entry per table row, rebuilt on every receive; the grid, range and validation methods
    ''' index it by row number.
    ''' </summary>
    Private m_listStructRowsData As New List(Of TableRowData)
    ''' <summary>
    ''' Scratch copy of the row being worked on. The group-test helpers read its DeviceName, so it
    ''' must hold the intended row before they are called.
    ''' </summary>
    Private m_structRowsData As TableRowData
    Private m_objSysEmergencySet As Sys_EmergencySet
    Private m_objEmergencyDevices As Dictionary(Of Short, EmergencyDevicesData)
    Private m_listIntEmergencySlotAndRelaysNumbers As Dictionary(Of Short, List(Of Short))
    Private m_enumRelayGroup As RelayGroup
    ''' <summary>
    ''' Device key names per group, filled once in InitializeTable. The CLIMATE list is exactly the
    ''' union of the HEAT, FAN and COOL lists.
    ''' </summary>
    Private m_listStrobjRelayGroupName As New Dictionary(Of RelayGroup, List(Of String))

    Public Sub New()
        m_intTableCommandID = 60
    End Sub

    ''' <summary>
    ''' An empty string lets the menu be shown, and here that needs at least one emergency card.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        If m_objConfigurator.TotalEmergencyCard > 0 Then
            Return String.Empty
        Else
            Return False
        End If
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        _ShowColumnsHeader = True
        Me.enable_send_to = True
        m_boolReadTableSizeFromController = True
        ' The size of one record is the size of structEmergencySetting, so the wire layout follows
        ' that structure.
        m_intRecordSize = Utilities.sizeof(m_structRowsData.EmergencyData)
        ' Dictionary.Add throws on a key that already exists, so InitializeTable can run only once
        ' per instance.
        m_listStrobjRelayGroupName.Add(RelayGroup.CLIMATE, New List(Of String)({"Heat", "RadiantLow", "RadiantHigh", "RadiantIgnition", "TunnelFan", "ExhaustFan", "StirFan", "Cool", "CoolPad", "Fogger"}))
        m_listStrobjRelayGroupName.Add(RelayGroup.HEAT, New List(Of String)({"Heat", "RadiantLow", "RadiantHigh", "RadiantIgnition"}))
        m_listStrobjRelayGroupName.Add(RelayGroup.FAN, New List(Of String)({"TunnelFan", "ExhaustFan", "StirFan"}))
        m_listStrobjRelayGroupName.Add(RelayGroup.COOL, New List(Of String)({"Cool", "CoolPad", "Fogger"}))

        m_objSysEmergencySet = CreateObjectReference("Sys_EmergencySet", True, True)
        ' One row per emergency channel. For example, 2 cards with 8 channels each give 16 rows,
        ' and a data size of 16 times the record size.
        m_intTableTotalRows = m_objConfigurator.TotalEmergencyCard * m_objConfigurator.NumberOfChannelsPerCard(CARD_KIND.CardKind_Emergency)
        m_intTotalTableDataSize = CInt(m_intRecordSize * m_intTableTotalRows)
        m_objEmergencyDevices = m_objDevicesGroupsManager.EmergencyCardDevices()
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        ' Buffer positions start at 1. The fields below are read in the same order that
        ' CopyDataForTransmit writes them.
        Dim offset As Integer = 1
        Dim listStrOnOf As New List(Of String)({"LangKey_Off", "LangKey_On"})
        Dim listStrClimateOperate As New List(Of String)({"LangKey_Temperature", "LangKey_MinVent"})
        m_listStructRowsData.Clear()
        With m_structRowsData
            For i As Integer = 1 To m_intTableTotalRows
                ' Resets every member so that no name, group or string from the previous record
                ' carries into this one.
                m_structRowsData = Nothing
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mDeviceID, DataDirection.BufferToVariable, offset) 'devicew where the alarm is
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mDiff, DataDirection.BufferToVariable, offset) 'device value of alarm 
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mRelayNumber, DataDirection.BufferToVariable, offset) 'relay number
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mDay, DataDirection.BufferToVariable, offset) 'work time after alarm start
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mSlotNumber, DataDirection.BufferToVariable, offset) 'slot number where relay is
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mOperation, DataDirection.BufferToVariable, offset) 'relay state value in emergency

                ' Keeps the raw diff for transmission before it is converted for display.
                m_structRowsData.NonConvertDiff = .EmergencyData.mDiff
                .EmergencyData.mDiff = DiffToView(.EmergencyData.mDiff)
                .mRelayGroup = RelayGroup.NONE
                .mDay = .EmergencyData.mDay.ToString
                .mOperate = ""
                ' Rows whose device ID is 0 or the no-device ID keep group NONE and get no device
                ' or display name, so the grid shows blank diff and day cells for them.
                If .EmergencyData.mDeviceID <> 0 And .EmergencyData.mDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                    .DeviceName = m_objDevicesGroupsManager.GroupKeyName(.EmergencyData.mDeviceID)
                    .DisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(.EmergencyData.mDeviceID) & m_objDevicesGroupsManager.DeviceNumber(.EmergencyData.mDeviceID)
                    .mRelayGroup = GetDeviceGroup()
                    ' Heat and cool rows show no day or operate text. Heat diffs are shown negated
                    ' to match the -25 to 0 heat range used in GetMinMaxValue and CheckValidation;
                    ' for example, if DiffToView leaves 3.0 unchanged, a heat row shows -3.0.
                    If .mRelayGroup = RelayGroup.HEAT Or .mRelayGroup = RelayGroup.COOL Then
                        .mDay = ""
                        .mOperate = ""
                        If m_structRowsData.mRelayGroup = RelayGroup.HEAT Then
                            .EmergencyData.mDiff *= -1
                        End If
                    End If
                    ' Fan rows get the operate text "0" and other rows get "1", while heat and
                    ' cool rows keep it empty.
                    If .mRelayGroup = RelayGroup.FAN Then
                        .mOperate = 0
                    End If
                    If .mRelayGroup = RelayGroup.OTHER Then
                        .mOperate = 1
                    End If
                End If
                m_listStructRowsData.Add(m_structRowsData)
            Next
        End With
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        ' Writes rows 0 to m_intTableTotalRows - 1 from the list, so the list must hold at least
        ' that many entries, as a prior receive provides.
        Dim offset As Integer = 1
        With m_structRowsData
            For i As Short = 0 To m_intTableTotalRows - 1
                m_structRowsData = m_listStructRowsData(i)
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mDeviceID, DataDirection.VariableToBuffer, offset)
                ' The diff sent is always NonConvertDiff, never the display value in mDiff, so
                ' neither DiffToView's conversion nor the heat sign flip reaches the controller.
                If .EmergencyData.mDiff <> .NonConvertDiff Then
                    .EmergencyData.mDiff = .NonConvertDiff
                End If
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mDiff, DataDirection.VariableToBuffer, offset)
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mRelayNumber, DataDirection.VariableToBuffer, offset)
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mDay, DataDirection.VariableToBuffer, offset)
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mSlotNumber, DataDirection.VariableToBuffer, offset)
                Utilities.ElementConverterA(conv_buf, .EmergencyData.mOperation, DataDirection.VariableToBuffer, offset)
            Next
        End With
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = TOTAL_COLUMNS
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Integer
        Try
            For i = 0 To m_intTableTotalRows - 1
                ' Each row is filled inside its own Try, so a failing row is logged and the
                ' remaining rows are still added.
                Try
                    With m_structRowsData
                        m_structRowsData = m_listStructRowsData(i)
                        Dim CardObject As RelayCardType = m_objDevicesGroupsManager.RelayCardTypeByDeviceID(.EmergencyData.mDeviceID)
                        dg_table.AddData(Utilities.SplitStringToWords(.DisplayName), i, DEVICE_NAME_COLUMN)
                        dg_table.AddData(.EmergencyData.mRelayNumber, i, RELAY_COLUMN)
                        ' Diff and day appear only for devices in the climate list, which means
                        ' heat, fan and cool rows. Heat and cool day cells are still blank because
                        ' mDay was cleared on receive.
                        If IsClimateDevicesGroup() = True Then
                            dg_table.AddData(.EmergencyData.mDiff, i, DIFF_COLUMN)
                            dg_table.AddData(.mDay, i, DAY_COLUMN)
                        Else
                            dg_table.AddData("", i, DIFF_COLUMN)
                            dg_table.AddData("", i, DAY_COLUMN)
                        End If
                        dg_table.AddData(.EmergencyData.mOperation, i, OPERATE_COLUMN)
                        dg_table.AddData(.mOperate, i, OPERATE_TYPE_COLUMN)
                    End With
                Catch ex As Exception
                    Utilities.WriteErrorToFile("EmergencySetting", "ConvertDataFromStructureToDataTable-1", m_intControllerID, m_intTableCommandID, ex.ToString())
                End Try
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("Emergency Setting", "ConvertDataFromStructureToDataTable", 0, 0, ex.ToString())
        End Try
        ' Runs after every row has been attempted, even if one failed; CheckValidation later
        ' reverts rejected cells to these help_array values.
        Me.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Returns the limits for a cell. Only the diff and day columns get limits, and every other
    ''' column returns 0 to 0 with no message. The same shared result object is reset and returned
    ''' on each call, and m_structRowsData is left holding this row.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        m_structRowsData = m_listStructRowsData(row_num)
        Select Case col_num
            Case DIFF_COLUMN            'Diff
                ' Heat diffs are shown negative, so their range is mirrored, running from the
                ' converted -25 up to 0.
                If m_structRowsData.mRelayGroup = RelayGroup.HEAT Then
                    m_objNumricMinMaxValue.MaxValue = 0
                    m_objNumricMinMaxValue.MinValue = DiffToView(-25.0F)
                Else
                    m_objNumricMinMaxValue.MaxValue = DiffToView(25.0F)
                    m_objNumricMinMaxValue.MinValue = DiffToView(0.0F)
                End If
            Case DAY_COLUMN             'Day
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 999
        End Select
        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Validates one edited cell and records accepted values in help_array, which holds the last
    ''' accepted value of each cell; rejected edits fall back to that value.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim min As Object = 0
        Dim max As Object = 0
        Dim err_code As Integer = -1
        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        ' An empty value is rejected before any other check.
        If value.ToString = "" Then
            m_objCheckValidationResult.ErrorMsg = "COMMON_CheckValidEmptyCell"
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.VALID_EMPTY_CELL
            Return m_objCheckValidationResult
        End If
        If (col_num = DIFF_COLUMN Or col_num = DAY_COLUMN) Then
            ' A non-zero code from the default check reverts the cell to its last accepted value
            ' without setting a range error here.
            err_code = CheckDefaultValidation(value)
            If err_code <> 0 Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If
        End If
        With m_structRowsData
            m_structRowsData = m_listStructRowsData(row_num)
            ' Uses the same limits as GetMinMaxValue; for any other column, min and max stay 0.
            Select Case col_num
                Case DIFF_COLUMN            'Diff
                    If m_structRowsData.mRelayGroup = RelayGroup.HEAT Then
                        max = 0
                        min = DiffToView(-25.0F)
                    Else
                        max = DiffToView(25.0F)
                        min = DiffToView(0.0F)
                    End If
                Case DAY_COLUMN             'Day
                    min = 0
                    max = 999
            End Select
            ' Accepted values go into both the change table and help_array, while out-of-range
            ' values get the range error and are reverted. For example, a day of 1200 is outside 0
            ' to 999, so the cell returns to its help_array value.
            If Utilities.CheckMinMaxValue(value, min, max) = True Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value
            Else
                m_objCheckValidationResult.SetError(min, max, CheckValidErrorCodes.NUM_VALUE_OUT_OF_RANGE, "LangKey_CheckValidMsg")
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            End If
        End With
        Return m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Tests the device of the row currently held in m_structRowsData, not a row passed in.
    ''' </summary>
    Protected Function IsClimateDevicesGroup() As Boolean
        Return m_listStrobjRelayGroupName(RelayGroup.CLIMATE).Contains(m_structRowsData.DeviceName)
    End Function

    Protected Function IsHeateGroup() As Boolean
        Return m_listStrobjRelayGroupName(RelayGroup.HEAT).Contains(m_structRowsData.DeviceName)
    End Function

    Protected Function IsFanGroup() As Boolean
        Return m_listStrobjRelayGroupName(RelayGroup.FAN).Contains(m_structRowsData.DeviceName)
    End Function

    Protected Function IsCoolGroup() As Boolean
        Return m_listStrobjRelayGroupName(RelayGroup.COOL).Contains(m_structRowsData.DeviceName)
    End Function

    ''' <summary>
    ''' Checks heat first, then fan, then cool, and a name found in none of these lists gives OTHER.
    ''' CopyDataForReceive calls it only for rows with a real device ID.
    ''' </summary>
    Private Function GetDeviceGroup() As RelayGroup
        If IsHeateGroup() = True Then
            Return RelayGroup.HEAT
        End If
        If IsFanGroup() = True Then
            Return RelayGroup.FAN
        End If
        If IsCoolGroup() = True Then
            Return RelayGroup.COOL
        End If
        Return RelayGroup.OTHER
    End Function

End Class
