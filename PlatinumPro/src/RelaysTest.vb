' Turns controller table buffers into display grids for two tables: emergency card status and a
' per-relay test view. Each class sets its command ID in the constructor and copies fields between
' conv_buf and its own structures. It then fills a datagridTable cell by cell in
' ConvertDataFromStructureToDataTable. EmergencyStatus picks its grid layout by whether card
' locations were supplied through EmergencyCardsData. RelaysTest keeps relays in a sorted list,
' and both its box/relay columns and its per-relay columns walk that list in the same row order,
' normalising each switch state on receive with a converter chosen by relay card type.
Imports SolnoLio
Imports DalnoMex
Imports System.Math
Imports DevicesGroupsManager
Imports ControllerConfiguration


''' <summary>
''' Shows two emergency card slots in a fixed 7-row grid: rows 0 and 1 hold temperatures, row 2 the
''' set point, rows 3 and 4 battery states, and rows 5 and 6 the on and off cycle times, all in
''' column 1.
''' </summary>
Public Class EmergencyStatus
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds both slots side by side; index 0 feeds rows 0 and 3, index 1 feeds rows 1 and 4.
    ''' </summary>
    Private emerg As EmergencyStatus_Struct
    ''' <summary>
    ''' A count of 0 selects the switch-card layout; any other count selects the PCI layout driven
    ''' by card_location.
    ''' </summary>
    Private _EmergencyCardsData As Relay_Card_Info
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 78
        emerg.Initialize()
        ' Starts with no card data so the switch-card layout is used until EmergencyCardsData is
        ' assigned.
        Me._EmergencyCardsData.count = 0
        _ShowColumnsHeader = False
    End Sub

    Public Property EmergencyCardsData() As Object
        Get
            Return _EmergencyCardsData
        End Get
        Set(value As Object)
            ' The value is cast to Relay_Card_Info, so passing any other type raises a cast error
            ' here rather than later.
            _EmergencyCardsData = CType(value, Relay_Card_Info)
        End Set
    End Property


    Public Overrides Function TableMenuCanBeDisplay() As String

        ' Nothing means the menu may be shown; otherwise the language key explains why it is
        ' hidden, e.g. zero emergency cards returns the key.
        Return IIf(m_objConfigurator.TotalEmergencyCard > 0, Nothing, "LangKey_EmergencyCardNotExistMsg")
    End Function

    Public Overrides Sub CopyData(data_direction As DataDirection)


        ' Only version 1 has a layout; for any other version nothing is copied and emerg keeps its
        ' previous values.
        If (Me.Table_Version = 1) Then

            CopyDataVer1(data_direction)

        End If

    End Sub
    ''' <summary>
    ''' Byte offsets are fixed, from 1 where the data starts after the command byte: each battery
    ''' takes one byte, each cycle time two, and the set point and each temperature four, so temp(0)
    ''' starts at 7 + 4 = 11. Changing one field's width shifts every later offset.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        ' The same offsets serve both directions, so one list describes both reading from and
        ' writing to conv_buf.
        ElementConverter(conv_buf, emerg.Battery(0), data_direction, 1)
        ElementConverter(conv_buf, emerg.Battery(1), data_direction, 2)
        ElementConverter(conv_buf, emerg.Cycle_On, data_direction, 3)
        ElementConverter(conv_buf, emerg.Cycle_Off, data_direction, 5)
        ElementConverter(conv_buf, emerg.P_Set, data_direction, 7)
        ElementConverter(conv_buf, emerg.temp(0), data_direction, 11)
        ElementConverter(conv_buf, emerg.temp(1), data_direction, 15)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        ' Seven rows match the row indices used by the three grid-filling methods; adding a field
        ' means raising this count.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 7

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, _
                                                       ByVal SelectedLanguage As Lang)

        ' After either layout fills rows 0, 1, 3 and 4, the rows shared by both layouts are
        ' written below.
        If (_EmergencyCardsData.count = 0) Then
            UpdateDataGrid_withSwitchCard(dg_table)
        Else
            UpdateDataGrid_withPCI(dg_table)
        End If

        ' Set point and cycle times are written whatever the card layout, so rows 2, 5 and 6 are
        ' always filled.
        dg_table.AddData(TempToView(emerg.P_Set, False), 2, 1)
        dg_table.AddData(emerg.Cycle_On, 5, 1)
        dg_table.AddData(emerg.Cycle_Off, 6, 1)

    End Sub
    ''' <summary>
    ''' Marks every slot N/A first, then overwrites only the slots that have a card, so an absent
    ''' slot or an unrecognised battery value stays N/A.
    ''' </summary>
    Private Sub UpdateDataGrid_withPCI(ByRef dg_table As datagridTable)

        Dim counter As Integer
        Dim index As Integer
        dg_table.AddData(LANG_KEY_NA, 0, 1)
        dg_table.AddData(LANG_KEY_NA, 1, 1)
        dg_table.AddData(LANG_KEY_NA, 3, 1)
        dg_table.AddData(LANG_KEY_NA, 4, 1)

        For counter = 0 To (_EmergencyCardsData.count - 1)
            ' With a single card its location picks the slot: location 7 shows slot 0, location 8
            ' shows slot 1, and any other location leaves index at 0. Example: one card at
            ' location 8 fills rows 1 and 4 while rows 0 and 3 stay N/A.
            If (_EmergencyCardsData.count = 1) Then
                If (_EmergencyCardsData.card_location(0) = 7) Then
                    index = 0
                End If
                If (_EmergencyCardsData.card_location(0) = 8) Then
                    index = 1
                End If
            Else
                ' With more cards the loop position is the slot, so slot order follows card order.
                index = counter
            End If
            ' A temperature of 100 is shown as the dashboard "none" string instead of a converted
            ' value.
            If (emerg.temp(index) = 100) Then
                dg_table.AddData(DASHBOARD_NONE_STRING, index, 1)
            Else
                dg_table.AddData(TempToView(emerg.temp(index), False), index, 1)
            End If
            ' Battery codes map 0 to Fail, 1 to Low and 2 to Good; the battery row is the slot
            ' index plus 3.
            If (emerg.Battery(index) = 0) Then
                dg_table.AddData("LangKey_Fail", index + 3, 1)

            ElseIf (emerg.Battery(index) = 1) Then
                dg_table.AddData("LangKey_Low", index + 3, 1)

            ElseIf (emerg.Battery(index) = 2) Then
                dg_table.AddData("LangKey_Good", index + 3, 1)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uses the configured emergency card count instead of card locations: two cards fill both
    ''' slots, exactly one card fills slot 0, and any other count fills slot 1. A slot left empty is
    ''' marked N/A, and a battery value outside 0–2 leaves its row unwritten.
    ''' </summary>
    Private Sub UpdateDataGrid_withSwitchCard(ByRef dg_table As datagridTable)
        Dim counter As Integer
        Dim fromZero As Boolean
        fromZero = False
        If (m_objConfigurator.TotalEmergencyCard = 2) Then

            For counter = 0 To 1
                If (emerg.temp(counter) = 100) Then
                    ' In this two-card branch a temperature of 100 shows N/A, unlike the
                    ' single-slot-1 branch below, which shows the "none" string.
                    dg_table.AddData(LANG_KEY_NA, counter, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(counter), False), counter, 1)
                End If
                If (emerg.Battery(counter) = 0) Then
                    dg_table.AddData("LangKey_Fail", counter + 3, 1)
                ElseIf (emerg.Battery(counter) = 1) Then
                    dg_table.AddData("LangKey_Low", counter + 3, 1)
                ElseIf (emerg.Battery(counter) = 2) Then
                    dg_table.AddData("LangKey_Good", counter + 3, 1)
                End If
            Next
        Else

            ' True only when the count is exactly 1, since 1 is odd; a count of 0 or more than 2
            ' falls to the slot 1 branch.
            If (m_objConfigurator.TotalEmergencyCard = 1 And
                m_objConfigurator.TotalEmergencyCard Mod 2 <> 0) Then
                fromZero = True
            End If
            If (fromZero) Then
                If (emerg.temp(0) = 100) Then
                    dg_table.AddData(LANG_KEY_NA, 0, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(0), False), 0, 1)
                End If

                If (emerg.Battery(0) = 0) Then
                    dg_table.AddData("LangKey_Fail", 3, 1)
                ElseIf (emerg.Battery(0) = 1) Then
                    dg_table.AddData("LangKey_Low", 3, 1)
                ElseIf (emerg.Battery(0) = 2) Then
                    dg_table.AddData("LangKey_Good", 3, 1)
                End If
                ' Slot 1 has no card here, so its temperature and battery rows are marked N/A.
                dg_table.AddData(LANG_KEY_NA, 1, 1)
                dg_table.AddData(LANG_KEY_NA, 4, 1)
            Else
                ' Reached for counts other than 1 and 2, including 0; only slot 1 is shown.
                If (emerg.temp(1) = 100) Then
                    dg_table.AddData(DASHBOARD_NONE_STRING, 1, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(1), False), 1, 1)
                End If
                If (emerg.Battery(1) = 0) Then
                    dg_table.AddData("LangKey_Fail", 4, 1)
                ElseIf (emerg.Battery(1) = 1) Then
                    dg_table.AddData("LangKey_Low", 4, 1)
                ElseIf (emerg.Battery(1) = 2) Then
                    dg_table.AddData("LangKey_Good", 4, 1)
                End If
                ' Slot 0 has no card here, so rows 0 and 3 are marked N/A.
                dg_table.AddData(LANG_KEY_NA, 0, 1)
                dg_table.AddData(LANG_KEY_NA, 3, 1)
            End If
        End If

    End Sub
  
  
End Class
    ''' <summary>
    ''' Reads one record per configured relay and shows it in a 10-column grid, one row per relay.
    ''' </summary>
    Public Class RelaysTest
    Inherits cPlatinumProTable
    Private Enum RelaySwitchStateConvertorMethods
        Regular
        Emergency
    End Enum

    ''' <summary>
    ''' Keyed by relay position 0 to TotalRelays − 1; SortedList keeps that order, which both
    ''' grid-filling passes depend on.
    ''' </summary>
    Private m_listStructRelaysAttributes As New SortedList(Of Short, RelaysTestData)
    Private m_structRelayAttribute As RelaysTestData
    ''' <summary>
    ''' Indexed by RelaySwitchStateConvertorMethods, so the Regular converter must be added before
    ''' the Emergency one.
    ''' </summary>
    Private m_listRelaySwitchStateConvertor As New List(Of Object)
    Private m_enumConverterMethod As RelaySwitchStateConvertorMethods = RelaySwitchStateConvertorMethods.Regular
    Protected m_liststrCardContainer As New Dictionary(Of CardContainerBox, String)
    ''' <summary>
    ''' Column indices of the grid; they must stay below the 10 columns set in SetRowsAndColsNum.
    ''' </summary>
    Const EXT_BOX_NUMBER As Byte = 0
    Const RELAY_NUMBER As Byte = 1
    Const DEVICE_NAME As Byte = 2
    Const RELAY_CARD_TYPE As Byte = 3
    Const CURRENT_VAL As Byte = 4
    Const CURRENT_MIN_VAL As Byte = 5
    Const CURRENT_MAX_VAL As Byte = 6
    Const ON_OFF_STTE As Byte = 7
    Const SWITCH_AUTO_MANUAL_STATE As Byte = 8
    Const IS_NC As Byte = 9
    Private m_listObjCardsData As New Dictionary(Of Dalnomex.CARD_KIND, List(Of CardAttribute))
    ''' <summary>
    ''' Running relay number shared between CopyDataForReceive and SetSwitchState; its size is also
    ''' added to the record size for newer memory versions.
    ''' </summary>
    Private RelayNumber As Integer
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 72
        ' Default record size without the relay number field; InitializeTable may enlarge it.
        m_intRecordSize = [sizeof](m_structRelayAttribute.ControllerData)
        ' add relay state menth for regular relays
        m_listRelaySwitchStateConvertor.Add(Utilities.RelaySwitchStateConvertor)
        ' add relay state menth for emergency relays
        m_listRelaySwitchStateConvertor.Add(Utilities.RelaySwitchStateEmergencyConvertor)
    End Sub
    ''' <summary>
    ''' Returns Nothing rather than an empty list when no relays were read, so callers must check
    ''' for Nothing.
    ''' </summary>
    Public ReadOnly Property RelaysData() As SortedList(Of Short, RelaysTestData)
        Get
            If (m_listStructRelaysAttributes.Count > 0) Then
                Return m_listStructRelaysAttributes
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' The base call runs first so the record sizes set below are the final ones.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' update record size if memory version is 15 or higher
        ' relay number field has added
        If (m_intMemoryVersion >= 15) Then
            ' Memory version 15 and above adds the relay number field to every record.
            m_intRecordSize = [sizeof](m_structRelayAttribute.ControllerData) + [sizeof](RelayNumber)
        Else
            m_intRecordSize = [sizeof](m_structRelayAttribute.ControllerData)
        End If
        ' Total bytes expected for the table, e.g. 10 relays of 20 bytes each give 200.
        m_intTotalTableDataSize = m_intRecordSize * m_objConfigurator.TotalRelays
    End Sub
    Public Overrides Function ExtensionNumber() As Dictionary(Of Integer, String)
        Dim liststrExitsBoxes As Dictionary(Of Integer, String) = m_objConfigurator.ExtensionQuantity
        Return liststrExitsBoxes
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 10
        ' One row per configured relay, matching the number of records read in CopyDataForReceive.
        m_intTableTotalRows = m_objConfigurator.TotalRelays
    End Sub
    ''' <summary>
    ''' Fills the box number and relay number columns by walking every channel of every external
    ''' card in list order, using a single running row index. Example: two cards of 8 channels in
    ''' boxes 1 and 2 give rows 0–7 box 1 and rows 8–15 box 2. Each row reads the relay stored under
    ''' the same key, so the total channel count must not exceed the number of relays read.
    ''' </summary>
    Public Sub SetExternalBoxes(ByRef dg_table As datagridTable)
        Dim itemIndex As Integer = 0
        Dim cardList As List(Of CardAttribute) = m_objConfigurator.GetCardAttributeList(CARD_KIND.AMIT_CARD)
        Dim ExtList As New List(Of CardAttribute)

        'Get only External cards
        For Each CardAtt As CardAttribute In cardList
            ' Keeps only entries whose kind is AMIT_CARD, so cards of other kinds get no rows.
            If (CardAtt.CardKind = CARD_KIND.AMIT_CARD) Then
                ExtList.Add(CardAtt)
            End If
        Next

        Dim lastExtNumber As Integer = 0
        Dim RelaysData As RelaysTestData
        For j As Integer = 0 To ExtList.Count - 1
            For i As Integer = 0 To ExtList(j).CardTotalChannels - 1
                ' Records the box of the current card; every channel of that card is shown with
                ' it.
                If (ExtList(j).CardBox <> lastExtNumber) Then
                    lastExtNumber = ExtList(j).CardBox
                End If
                ' The key is the running row index, so a row past the last stored relay raises a
                ' missing-key error.
                RelaysData = m_listStructRelaysAttributes(itemIndex)
                dg_table.AddData(lastExtNumber, itemIndex, EXT_BOX_NUMBER)
                dg_table.AddData(RelaysData.RelayNumber, itemIndex, RELAY_NUMBER)
                itemIndex += 1
            Next
        Next

    End Sub
    ''' <summary>
    ''' Row numbers follow the sorted list order, which matches the row order used by
    ''' SetExternalBoxes.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, _
                                                            ByVal SelectedLanguage As Lang)
        Dim index As Integer = 0

        SetExternalBoxes(dg_table)

        For Each structItem As KeyValuePair(Of Short, RelaysTestData) In m_listStructRelaysAttributes
            Dim displayName As String
            ' Device name and card type are written only for a real device; a device ID of 0 or
            ' NONE_DEVICE_ID leaves both cells empty.
            If (structItem.Value.ControllerData.DeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID) And _
                   (structItem.Value.ControllerData.DeviceID <> 0) Then
                Dim index2 As Short = m_objDevicesGroupsManager.DeviceNumber(structItem.Value.ControllerData.DeviceID)
                Dim groupName As String = m_objDevicesGroupsManager.GroupNameForDisplay(Convert.ToUInt32(structItem.Value.ControllerData.DeviceID), SelectedLanguage)
                displayName = String.Format("DeviceGroup_{0}", groupName)
                ' Produces a composite key such as
                ' "LangKey_ParametersOnly_2||$DeviceGroup_<group>||<number>", split on "||" when
                ' displayed.
                displayName = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", displayName, "||", index2)
                dg_table.AddData(displayName, index, DEVICE_NAME)
                ' Card types are shown as numeric codes 0–5; a card type not listed here leaves
                ' the cell empty.
                Select Case (m_objDevicesGroupsManager.RelayCardTypeByDeviceID(structItem.Value.ControllerData.DeviceID))

                    Case RelayCardType.GOLDEN_EGG
                        dg_table.AddData(Convert.ToInt32(CByte(5)), index, RELAY_CARD_TYPE)
                        Exit Select
                    Case RelayCardType.EMERGENCY
                        dg_table.AddData(Convert.ToInt32(CByte(4)), index, RELAY_CARD_TYPE)
                        Exit Select
                    Case RelayCardType.TRIAC
                        dg_table.AddData(Convert.ToInt32(CByte(2)), index, RELAY_CARD_TYPE)
                        Exit Select
                    Case RelayCardType.SNEK
                        dg_table.AddData(Convert.ToInt32(CByte(1)), index, RELAY_CARD_TYPE)
                        Exit Select
                    Case RelayCardType.GOLDEN_EGG_3
                        dg_table.AddData(Convert.ToInt32(CByte(3)), index, RELAY_CARD_TYPE)
                        Exit Select
                    Case RelayCardType.NONE_RELAY_CARD
                        dg_table.AddData(Convert.ToInt32(CByte(0)), index, RELAY_CARD_TYPE)
                        Exit Select
                End Select
            End If

            ' The value and state columns are written for every relay, with or without a device.
            dg_table.AddData(structItem.Value.ControllerData.CurrentValue, index, CURRENT_VAL)
            dg_table.AddData(structItem.Value.ControllerData.CurrentMinValue, index, CURRENT_MIN_VAL)
            dg_table.AddData(structItem.Value.ControllerData.CurrentMaxValue, index, CURRENT_MAX_VAL)
            dg_table.AddData(structItem.Value.ControllerData.OnOffState, index, ON_OFF_STTE)
            dg_table.AddData(structItem.Value.ControllerData.SwitchAutoManualState, _
                             index, SWITCH_AUTO_MANUAL_STATE)

            dg_table.AddData(structItem.Value.ControllerData.IsNC, index, IS_NC)
            index += 1

        Next
        ' Runs after every row is filled.
        UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Reads TotalRelays records back to back from conv_buf into a freshly cleared list. The field
    ''' order below must match the record layout. Each record's relay number either comes from the
    ''' buffer or is counted from 1, and it is set before SetSwitchState, which needs it to find the
    ''' card type.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()

        Dim index As Integer
        ' One offset is shared by every read across all relays; it is never reset between records.
        Dim startCopy As Integer = 1
        Dim CopyFromFirstRelay As Boolean = False

        ' Resets the running counter to 0 so version 1 numbering restarts at 1.
        RelayNumber = Nothing
        m_listStructRelaysAttributes.Clear()

        Try

            For index = 0 To m_objConfigurator.TotalRelays - 1

                ' Clears the previous record so no field carries over from the last relay.
                m_structRelayAttribute = Nothing
                ElementConverterA(conv_buf, m_structRelayAttribute.ControllerData.DeviceID, DataDirection.FromByteToElement, startCopy)
                ElementConverterA(conv_buf, m_structRelayAttribute.ControllerData.CurrentValue, DataDirection.FromByteToElement, startCopy)
                ' Current is kept to two decimals, e.g. 1.237 becomes 1.24.
                m_structRelayAttribute.ControllerData.CurrentValue = Math.Round(m_structRelayAttribute.ControllerData.CurrentValue, 2)
                ' Newer table versions carry a relay number in each record; version 1 does not.
                If (Table_Version > 1) Then
                    ElementConverterA(conv_buf, RelayNumber, DataDirection.FromByteToElement, startCopy)
                    ' The flag is set on the first relay and never cleared, so every received
                    ' number is stored one higher, e.g. a received 0 becomes relay 1.
                    If (index = 0) Then
                        CopyFromFirstRelay = True
                    End If
                    If (CopyFromFirstRelay) Then
                        RelayNumber += 1
                    End If
                Else
                    ' Version 1 counts relays from 1, e.g. the third record (index 2) becomes
                    ' relay 3.
                    RelayNumber += 1
                End If

                ElementConverterA(conv_buf, m_structRelayAttribute.ControllerData.CurrentMinValue, DataDirection.FromByteToElement, startCopy)
                ElementConverterA(conv_buf, m_structRelayAttribute.ControllerData.CurrentMaxValue, DataDirection.FromByteToElement, startCopy)
                ElementConverterA(conv_buf, m_structRelayAttribute.ControllerData.OnOffState, DataDirection.FromByteToElement, startCopy)
                ElementConverterA(conv_buf, m_structRelayAttribute.ControllerData.SwitchAutoManualState, DataDirection.FromByteToElement, startCopy)
                ElementConverterA(conv_buf, m_structRelayAttribute.ControllerData.IsNC, DataDirection.FromByteToElement, startCopy)

                ' Name lookups run only for a real device; a device ID of 0 or NONE_DEVICE_ID
                ' leaves DeviceName empty.
                If (m_structRelayAttribute.ControllerData.DeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID) And _
                    (m_structRelayAttribute.ControllerData.DeviceID <> 0) Then
                    m_objDevicesGroupsManager.DeviceNumber(m_structRelayAttribute.ControllerData.DeviceID)
                    m_structRelayAttribute.DeviceName = m_objDevicesGroupsManager.GroupNameForDisplay(m_structRelayAttribute.ControllerData.DeviceID)

                End If
                ' Must be set before SetSwitchState, which looks up the card type by this number.
                m_structRelayAttribute.RelayNumber = RelayNumber
                SetSwitchState()

                ' Stored under the loop index, not the relay number, so keys stay 0 to TotalRelays
                ' − 1.
                m_listStructRelaysAttributes.Add(index, m_structRelayAttribute)

            Next
        Catch ex As Exception
            ' Logs with the controller and table command IDs, then rethrows. The list keeps only
            ' the relays added before the failure.
            Utilities.WriteErrorToFile("RelaysTest", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, 0, Nothing)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' An empty key falls back to the base class's relay string; any other key is returned
    ''' unchanged.
    ''' </summary>
    Private Function GetMultiLanguageString(ByVal RequestedStringKey As String, ByVal relay As UInteger) As String

        If (RequestedStringKey = "") Then
            Return MyBase.GetRelayLanguageString(relay)
        Else
            Return RequestedStringKey
        End If
    End Function
    Private Function OddRelay() As Boolean

        ' Relay numbers with remainder 1 or 3 modulo 5 count as odd, e.g. 8 (remainder 3);
        ' multiples of 5 are neither odd nor even here.
        If (m_structRelayAttribute.RelayNumber Mod 5 = 1 Or _
            m_structRelayAttribute.RelayNumber Mod 5 = 3) Then

            Return True
        Else
            Return False
        End If

    End Function
    Private Function EvenRelay() As Boolean

        ' Remainder 2 or 4 modulo 5 counts as even, e.g. 7 (remainder 2).
        If (m_structRelayAttribute.RelayNumber Mod 5 = 2 Or _
            m_structRelayAttribute.RelayNumber Mod 5 = 4) Then

            Return True
        Else
            Return False
        End If

    End Function
    Private Sub SetSwitchState()
        ' The card type comes from the configurator by relay number, so RelayNumber must already
        ' be set.
        Dim cardType As RelayCardType = m_objConfigurator.RelayCardTypebyRelayNumber(m_structRelayAttribute.RelayNumber)
        Dim sss As String
        sss = "Relay Number: " & m_structRelayAttribute.RelayNumber & "  Card Type: " & cardType.ToString
        sss = sss & " - > State Before Convert: " + m_structRelayAttribute.ControllerData.SwitchAutoManualState.ToString

        ' Every card type other than EMERGENCY uses the regular converter.
        m_enumConverterMethod = RelaySwitchStateConvertorMethods.Regular
        If (cardType = RelayCardType.EMERGENCY) Then
            m_enumConverterMethod = RelaySwitchStateConvertorMethods.Emergency
        End If

        ' The chosen converter is called late-bound with the raw switch state and the on/off
        ' state, and its result is narrowed to a byte, so it must return a value from 0 to 255.
        m_structRelayAttribute.ControllerData.SwitchAutoManualState = CByte(m_listRelaySwitchStateConvertor(m_enumConverterMethod)(m_structRelayAttribute.ControllerData.SwitchAutoManualState, _
                                                                             m_structRelayAttribute.ControllerData.OnOffState))
        sss = sss & "  State After Convert: " + m_structRelayAttribute.ControllerData.SwitchAutoManualState.ToString

    End Sub
End Class
