' Maps a controller table of variable-speed fan levels (command 160) between the controller's byte
' buffer and an editable three-column grid, and also picks the water-and-feed table handler.
' SpeedFanLevelsSTD counts tunnel and exhaust fans on the analog-output and virtual cards at
' initialization. It reads that many 8-byte records into a list and shows each one as a name, a
' minimum and a maximum. Grid edits are written back into the list, and the list is sent to the
' controller. WaterAndFeed builds one of four handler classes from the feed mode and memory
' version and hands initialization to it.
Imports DalnoMex
Imports DevicesGroupsManager
Imports SolnoLio


Public Class SpeedFanLevelsSTD
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Field order is the order in which fields are read from and written to the buffer, so
    ''' reordering them changes the wire layout.
    ''' </summary>
    Private Structure SpeedLevelSTDStruct
        Dim FanCode As UInt32
        Dim Minimum As Int16  'Int16 per QA request (need 1 to 127)
        Dim Maximum As Int16  'Int16 per QA request (need 1 to 127)
    End Structure

    ''' <summary>
    ''' One record per fan; the grid's row index is the list index, and the display code expects
    ''' tunnel then exhaust fans of the analog-output card, followed by tunnel then exhaust fans of
    ''' the virtual card.
    ''' </summary>
    Private m_listObjSpeedFanLevels As New List(Of SpeedLevelSTDStruct)
    ''' <summary>
    ''' A working copy reused by several methods. The structure is a value type, so changes to this
    ''' copy reach the list only when it is stored back.
    ''' </summary>
    Private m_objSpeedFanLevels As SpeedLevelSTDStruct

    Private m_listStrColumnsHeaders As New List(Of String)
    ''' <summary>
    ''' Row count. It is a Byte, so the combined fan count must stay within 0 to 255.
    ''' </summary>
    Private m_intTotalSpeedFan As Byte
    Private m_intTotalSpeedFanAnalogOut As Byte
    Private m_intTotalSpeedFanVirtualCard As Byte

    Public Sub New()
        ' Command 160 identifies this table when exchanging data with the controller.
        m_intTableCommandID = 160
        _ShowColumnsHeader = True
        enable_send_to = True  'table on the right (update multiselect)
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intRecordSize = 8 '4(UINT32 FanCode) + 2(Int16 Min) +2(Int16 Max)

        ' Tunnel and exhaust fans are counted per card kind. These are the same four counts the
        ' display loops walk, so their sum matches the number of records read.
        m_intTotalSpeedFanAnalogOut = CShort(m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.PRO_AOUT) + _
                                      m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.PRO_AOUT))

        m_intTotalSpeedFanVirtualCard = CShort(m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.VIRTUAL_PRO) + _
                                      m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.VIRTUAL_PRO))

        ' Adding the two Byte counts throws an overflow exception if the total passes 255.
        m_intTotalSpeedFan = m_intTotalSpeedFanAnalogOut + m_intTotalSpeedFanVirtualCard
    End Sub

    ''' <summary>
    ''' Returns an empty string when the menu may be shown, otherwise a language key. Only one card
    ''' kind is checked: the virtual card when it exists, the analog-output card otherwise. So when
    ''' a virtual card is present, fans on the analog-output card do not count.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim strDeviceNotDefined As String = String.Empty

        If (m_objConfigurator.CardExist(CARD_KIND.VIRTUAL_PRO) = True) Then
            If CShort(m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.VIRTUAL_PRO) + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.VIRTUAL_PRO)) = 0 Then
                strDeviceNotDefined = "LangKey_VarSpeedFanDeviceNotDefined"
            End If
        Else
            ' there is no virtual card
            If CShort(m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.PRO_AOUT) + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.PRO_AOUT)) = 0 Then
                strDeviceNotDefined = "LangKey_VarSpeedFanDeviceNotDefined"
            End If
        End If
        Return strDeviceNotDefined
    End Function

    Protected Overrides Sub CopyDataForReceive()    'controller ->programer 
        ' A single running position, starting at 1, is passed to every field read of every record,
        ' so fields are consumed in struct order for each record in turn.
        Dim index As Integer = 1

        Try
            ' Reads exactly m_intTotalSpeedFan records, so InitializeTable must have run first.
            ' Records are appended to the list, not replacing earlier entries.
            For intIndex As Integer = 0 To m_intTotalSpeedFan - 1
                m_objSpeedFanLevels = New SpeedFanLevelsSTD.SpeedLevelSTDStruct
                Utilities.ElementConverterA(conv_buf, m_objSpeedFanLevels.FanCode, DataDirection.WORD_TO_SHORT, index)
                Utilities.ElementConverterA(conv_buf, m_objSpeedFanLevels.Minimum, DataDirection.WORD_TO_SHORT, index)
                Utilities.ElementConverterA(conv_buf, m_objSpeedFanLevels.Maximum, DataDirection.WORD_TO_SHORT, index)

                m_listObjSpeedFanLevels.Add(m_objSpeedFanLevels)
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevelsSTD", "CopyDataForReceive", m_intControllerID, m_intTableCommandID, ex.ToString)
            ' The error is logged with the controller and table IDs, then rethrown so the caller
            ' still sees the failure.
            Throw
        End Try
    End Sub

    Protected Overrides Sub CopyDataForTransmit()   'programer ->Controller 
        Dim index As Integer = 1
        Try
            ' Writes every record in list order, so the amount sent follows the list length rather
            ' than the fan count.
            For intIndex As Integer = 0 To m_listObjSpeedFanLevels.Count - 1
                m_objSpeedFanLevels = m_listObjSpeedFanLevels(intIndex)
                Utilities.ElementConverterA(conv_buf, CInt(m_objSpeedFanLevels.FanCode), DataDirection.SHORT_TO_WORD, index)
                Utilities.ElementConverterA(conv_buf, m_objSpeedFanLevels.Minimum, DataDirection.SHORT_TO_WORD, index)
                Utilities.ElementConverterA(conv_buf, m_objSpeedFanLevels.Maximum, DataDirection.SHORT_TO_WORD, index)
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevelsSTD", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Rows come from the fan count computed in InitializeTable; the three columns are fan
        ' name, minimum and maximum.
        m_intTableTotalRows = m_intTotalSpeedFan
        m_intTableTotalColumns = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try

            Dim intIndex As Integer
            Dim intIndexInTable As Integer = 0
            ' The four loops fill column 0 in a fixed order, each continuing from the row where
            ' the last stopped. Example: 2 tunnel and 1 exhaust fan on analog output plus 1 tunnel
            ' fan on the virtual card give rows 0 to 1, row 2 and row 3. The text is the group
            ' display name, "||", then the device number, both looked up from that row's FanCode.
            For intIndex = 0 To m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.PRO_AOUT) - 1
                dg_table(intIndexInTable, 0) = m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjSpeedFanLevels(intIndexInTable).FanCode) + "||" + CStr(m_objDevicesGroupsManager.DeviceNumber(m_listObjSpeedFanLevels(intIndexInTable).FanCode))
                intIndexInTable = intIndexInTable + 1
            Next
            For intIndex = 0 To m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.PRO_AOUT) - 1
                dg_table(intIndexInTable, 0) = m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjSpeedFanLevels(intIndexInTable).FanCode) + "||" + CStr(m_objDevicesGroupsManager.DeviceNumber(m_listObjSpeedFanLevels(intIndexInTable).FanCode))
                intIndexInTable = intIndexInTable + 1
            Next
            For intIndex = 0 To m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.VIRTUAL_PRO) - 1
                dg_table(intIndexInTable, 0) = m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjSpeedFanLevels(intIndexInTable).FanCode) + "||" + CStr(m_objDevicesGroupsManager.DeviceNumber(m_listObjSpeedFanLevels(intIndexInTable).FanCode))
                intIndexInTable = intIndexInTable + 1
            Next
            For intIndex = 0 To m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.VIRTUAL_PRO) - 1
                dg_table(intIndexInTable, 0) = m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjSpeedFanLevels(intIndexInTable).FanCode) + "||" + CStr(m_objDevicesGroupsManager.DeviceNumber(m_listObjSpeedFanLevels(intIndexInTable).FanCode))
                intIndexInTable = intIndexInTable + 1
            Next


            ' Uses m_intTableTotalRows, so SetRowsAndColsNum must have run, and the list must hold
            ' at least that many records.
            For intIndex = 0 To m_intTableTotalRows - 1
                dg_table(intIndex, 1) = m_listObjSpeedFanLevels(intIndex).Minimum
                dg_table(intIndex, 2) = m_listObjSpeedFanLevels(intIndex).Maximum
            Next


            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevelsSTD", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For intIndex As Integer = 0 To m_intTableTotalRows - 1
                ' The indexer returns a copy of the structure. Removing and reinserting at the
                ' same index puts the edited copy back without shifting any other row.
                m_objSpeedFanLevels = m_listObjSpeedFanLevels(intIndex)
                m_listObjSpeedFanLevels.RemoveAt(intIndex)

                ' Only minimum and maximum come from the grid; FanCode keeps the value received
                ' from the controller.
                m_objSpeedFanLevels.Minimum = dg_table(intIndex, 1)
                m_objSpeedFanLevels.Maximum = dg_table(intIndex, 2)

                m_listObjSpeedFanLevels.Insert(intIndex, m_objSpeedFanLevels)
            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevelsSTD", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Column 1 accepts 0 to 100. Column 2's lower bound is the row's current minimum in the grid,
    ''' so a maximum cannot be entered below it. Any other column gets 0 to 0 and an empty message.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Select Case col_num
            Case 1 'minimum
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 100
            Case 2 'maximum
                m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num).Item(1)
                m_objNumricMinMaxValue.MaxValue = 100
        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        ' Edits are applied to a copy of the pre-edit table. help_array is updated alongside so
        ' both hold the same cell values.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        ' When default validation does not pass, the result is returned before any cell is
        ' changed.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR Then
            Return m_objCheckValidationResult
        End If
        Select Case col_num
            Case 1 'minimum
                ' With the maximum at 100 the minimum is stored alone, because the minimum's own
                ' range also stops at 100.
                If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + 1) = 100 Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    help_array(row_num, col_num) = value
                Else
                    ' A minimum above the maximum pulls the maximum up with it. For example,
                    ' maximum 60 and new minimum 75 leave both at 75; otherwise only the minimum
                    ' changes.
                    If value > m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + 1) Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + 1) = value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                        help_array(row_num, col_num) = value
                        help_array(row_num, col_num + 1) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + 1)
                    Else
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                        help_array(row_num, col_num) = value
                    End If
                End If
            Case 2 'maximum
                ' The maximum is stored without a comparison here; its lower bound is enforced
                ' through GetMinMaxValue.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                help_array(row_num, col_num) = value
        End Select
        Return m_objCheckValidationResult
    End Function

End Class ' end Class SpeedFanLevelsSTD

''' <summary>
''' The water and feed table differs between memory versions and feeding modes.
''' Instead of checking the version in every action, a dedicated class is created for each case
''' according to the feeding mode (quantity or time) and the memory version,
''' and this class delegates to it. A new version gets a new class and the old one stays as it was.
''' </summary>
''' <remarks></remarks>

Public Class WaterAndFeed
    Inherits cPlatinumTableCreator
    ''' <summary>
    ''' The handler choice reads m_objProgramSetup and m_intMemoryVersion after base initialization.
    ''' The same preferences and related objects are then passed on to the chosen handler.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' A FeedByQuantity of zero selects the non-quantity classes, and any other value selects
        ' the quantity classes. Within each pair, memory versions 0 to 3 get the older class and
        ' every other value, negatives included, gets the newer one.
        If (m_objProgramSetup.FeedByQuantity = 0) Then
            Select Case m_intMemoryVersion
                Case 0 To 3
                    m_objActiveObject = New WaterAndFeedBaseClass
                Case Else
                    m_objActiveObject = New WaterAndFeedNew
            End Select
        Else
            Select Case m_intMemoryVersion
                Case 0 To 3
                    m_objActiveObject = New WaterAndFeedQuantity
                Case Else
                    m_objActiveObject = New WaterAndFeedQuantityNew
            End Select
        End If

        m_objActiveObject.InitializeTable(TablePreferncesSet, RelatedObjects)


    End Sub

End Class
