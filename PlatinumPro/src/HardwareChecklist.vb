' Lists the installed hardware cards of each kind, one grid row per card, showing name, box, slot,
' status and channel count. InitializeTable collects the cards per kind from m_objConfigurator,
' and SetRowsAndColsNum sizes the grid from those lists. ConvertDataFromStructureToDataTable walks
' the kinds in a fixed order, adding one labelled span per kind to the secondary table and rows
' through ConvertDataFromCardAttributeToDataTable. The row counter is passed by reference so each
' card lands on the next free row. RTD5 cards take part only when MemoryVersion is at least 24, a
' check made both at initialization and at grid fill.
Imports SolnoLio
Imports DalnoMex
Imports PlatinumPro.modConsts

Public Class HardwareChecklist
    Inherits cPlatinumProIOBaseTable

    ''' <summary>
    ''' Values 0 to 4 are used directly as the grid column index of each field.
    ''' </summary>
    Private Enum ColumnNames
        SensorName
        Box
        Slot
        Status
        Channels
    End Enum

    Private m_listObjCardsData As New Dictionary(Of CARD_KIND, List(Of CardAttribute))
    ''' <summary>
    ''' Only CardOK and CardError are mapped, so a card whose CardError holds any other value throws
    ''' KeyNotFoundException when its status is looked up.
    ''' </summary>
    Private m_liststrCardStatus As New Dictionary(Of CardStatus, String)
    Private PRO_Controllers As Boolean
    Sub New()

        m_intTableCommandID = 14
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Both dictionaries are cleared before Add so a repeated InitializeTable does not throw on
        ' duplicate keys.
        m_listObjCardsData.Clear()
        m_liststrCardStatus.Clear()
        m_liststrCardStatus.Add(CardStatus.CardOK, "LangKey_OK")
        m_liststrCardStatus.Add(CardStatus.CardError, "LangKey_Error")


        m_listObjCardsData.Add(CARD_KIND.Relays, m_objConfigurator.InstalledCard(CARD_KIND.Relays))
        m_listObjCardsData.Add(CARD_KIND.AlarmOutputs, m_objConfigurator.InstalledCard(CARD_KIND.AlarmOutputs))
        m_listObjCardsData.Add(CARD_KIND.AnalogInputs, m_objConfigurator.InstalledCard(CARD_KIND.AnalogInputs))
        m_listObjCardsData.Add(CARD_KIND.AnalogOutputs, m_objConfigurator.InstalledCard(CARD_KIND.AnalogOutputs))
        m_listObjCardsData.Add(CARD_KIND.DigitalInputs, m_objConfigurator.InstalledCard(CARD_KIND.DigitalInputs))
        m_listObjCardsData.Add(CARD_KIND.Pressure, m_objConfigurator.InstalledCard(CARD_KIND.Pressure))
        m_listObjCardsData.Add(CARD_KIND.Scales, m_objConfigurator.InstalledCard(CARD_KIND.Scales))
        m_listObjCardsData.Add(CARD_KIND.RLed, m_objConfigurator.InstalledCard(CARD_KIND.RLed))
        ' The RTD5 key exists only under this condition; the grid fill checks the same
        ' MemoryVersion bound before reading it.
        If MemoryVersion >= 24 Then
            m_listObjCardsData.Add(CARD_KIND.RTD5, m_objConfigurator.InstalledCard(CARD_KIND.RTD5))
        End If


        Select Case m_enumPlatinumType
            Case 1111, 1104, 1113, 1115, 1116, 1117, 1119, 1120
                PRO_Controllers = True
            Case Else
                PRO_Controllers = False
        End Select

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        ' One row per installed card across all kinds; for example 2 relay cards and 3 analog
        ' input cards give 5 rows.
        m_intTableTotalRows = 0

        For Each digital_card In m_listObjCardsData
            m_intTableTotalRows += digital_card.Value.Count
        Next

        m_intTableTotalColumns = 5

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' row is advanced by ConvertDataFromCardAttributeToDataTable, so after each kind it points
        ' to the first row of the next kind.
        Dim row As Integer = 0
        Dim count As Integer

        CleanSecondaryMDTTable()
        count = m_listObjCardsData(CARD_KIND.AnalogInputs).Count
        ' Each kind gets one secondary row spanning its cards, for example rows 3 to 4 when row is
        ' 3 and there are 2 cards, or -1 to -1 when there are none. Its second text is the cell at
        ' row 4, column 12 of m_dtMDTTable, joined by "=" to the kind's total channel count.
        AddRowToSecondaryMDTTable(If(count > 0, row, -1), If(count > 0, row + count - 1, -1), "LangKey_AnalogInput", CStr(m_dtMDTTable.Rows(4).Item(12) & "=" & m_objConfigurator.TotalAnalogInChannels))

        For Each CardData In m_listObjCardsData(CARD_KIND.AnalogInputs)
            ConvertDataFromCardAttributeToDataTable("LangKey_AnalogInput", dg_table, CardData, row)
        Next


        count = m_listObjCardsData(CARD_KIND.DigitalInputs).Count
        AddRowToSecondaryMDTTable(If(count > 0, row, -1), If(count > 0, row + count - 1, -1), "LangKey_DigitalInput", CStr(m_dtMDTTable.Rows(4).Item(12) & "=" & m_objConfigurator.TotalDigitalInChannels))

        For Each CardData In m_listObjCardsData(CARD_KIND.DigitalInputs)
            ConvertDataFromCardAttributeToDataTable("LangKey_DigitalInput", dg_table, CardData, row)
        Next

        count = m_listObjCardsData(CARD_KIND.AnalogOutputs).Count
        AddRowToSecondaryMDTTable(If(count > 0, row, -1), If(count > 0, row + count - 1, -1), "LangKey_AnalogOutput", CStr(m_dtMDTTable.Rows(4).Item(12) & "=" & m_objConfigurator.TotalAnalogOutputChannels))

        For Each CardData In m_listObjCardsData(CARD_KIND.AnalogOutputs)
            ConvertDataFromCardAttributeToDataTable("LangKey_AnalogOutput", dg_table, CardData, row)
        Next

        count = m_listObjCardsData(CARD_KIND.Scales).Count
        AddRowToSecondaryMDTTable(If(count > 0, row, -1), If(count > 0, row + count - 1, -1), "LangKey_Scales", CStr(m_dtMDTTable.Rows(4).Item(12) & "=" & m_objConfigurator.TotalScalesChannels))

        Dim rsucounter As Integer = 0
        Dim scalecounter As Integer = 0
        ' Scale, load cell and untyped cards are numbered by their slot number, RSU cards by a
        ' running count from 1; cards of any other subtype get no row here.
        For Each CardData In m_listObjCardsData(CARD_KIND.Scales)
            If CardData.CardSubType = RelayCardType.Scales Or CardData.CardSubType = RelayCardType.LoadCell Or CardData.CardSubType = RelayCardType.None Then
                scalecounter += 1
                ' Passing the slot number as index means a card in slot 0 falls back to
                ' CardEnumNum + 1 for its displayed number, because index 0 selects that branch.
                ConvertDataFromCardAttributeToDataTable("LangKey_Scales", dg_table, CardData, row, CardData.CardSlotNumber)
            ElseIf CardData.CardSubType = RelayCardType.RSU_HP Then
                rsucounter += 1
                ConvertDataFromCardAttributeToDataTable("PP_RSU", dg_table, CardData, row, rsucounter)
            End If
        Next

        count = m_listObjCardsData(CARD_KIND.Pressure).Count
        AddRowToSecondaryMDTTable(If(count > 0, row, -1), If(count > 0, row + count - 1, -1), "LangKey_StaticPressure", CStr(m_dtMDTTable.Rows(4).Item(12) & "=" & m_objConfigurator.TotalPressureChannels))

        For Each CardData In m_listObjCardsData(CARD_KIND.Pressure)
            ConvertDataFromCardAttributeToDataTable("LangKey_StaticPressure", dg_table, CardData, row)
        Next


        count = m_listObjCardsData(CARD_KIND.AlarmOutputs).Count
        AddRowToSecondaryMDTTable(If(count > 0, row, -1), If(count > 0, row + count - 1, -1), "LangKey_Alarm", CStr(m_dtMDTTable.Rows(4).Item(12) & "=" & m_objConfigurator.TotalAlarmChannels))

        For Each CardData In m_listObjCardsData(CARD_KIND.AlarmOutputs)
            ConvertDataFromCardAttributeToDataTable("LangKey_Alarm", dg_table, CardData, row)
        Next

        count = m_listObjCardsData(CARD_KIND.RLed).Count
        AddRowToSecondaryMDTTable(If(count > 0, row, -1), If(count > 0, row + count - 1, -1), "LangKey_Rled", CStr(m_dtMDTTable.Rows(4).Item(12) & "=" & m_objConfigurator.TotalRLedChannels))

        For Each CardData In m_listObjCardsData(CARD_KIND.RLed)
            ConvertDataFromCardAttributeToDataTable("LangKey_Rled", dg_table, CardData, row)
        Next

        If MemoryVersion >= 24 Then
            count = m_listObjCardsData(CARD_KIND.RTD5).Count
            AddRowToSecondaryMDTTable(If(count > 0, row, -1), If(count > 0, row + count - 1, -1), "LangKey_RDT5", CStr(m_dtMDTTable.Rows(4).Item(12) & "=" & m_objConfigurator.TotalRTD5Channels))

            For Each CardData In m_listObjCardsData(CARD_KIND.RTD5)
                ConvertDataFromCardAttributeToDataTable("LangKey_RDT5", dg_table, CardData, row)
            Next
        End If

        count = m_listObjCardsData(CARD_KIND.Relays).Count
        AddRowToSecondaryMDTTable(If(count > 0, row, -1), If(count > 0, row + count - 1, -1), "LangKey_Relays", CStr(m_dtMDTTable.Rows(4).Item(12) & "=" & m_objConfigurator.TotalRelays))

        ' Each relay card is labelled by its subtype; a subtype outside the six tested adds no
        ' row.
        For Each CardData In m_listObjCardsData(CARD_KIND.Relays)
            If CardData.CardSubType = RelayCardType.NC Then
                ConvertDataFromCardAttributeToDataTable("LangKey_NormallyClose", dg_table, CardData, row)
            End If
            If CardData.CardSubType = RelayCardType.NO_Curr Then
                ConvertDataFromCardAttributeToDataTable("N.O.Curr.", dg_table, CardData, row)
            End If
            If CardData.CardSubType = RelayCardType.NO_Emer Then
                ConvertDataFromCardAttributeToDataTable("N.O.Emergency", dg_table, CardData, row)
            End If
            If CardData.CardSubType = RelayCardType.NO Then
                ConvertDataFromCardAttributeToDataTable("LangKey_NormallyOpen", dg_table, CardData, row)
            End If
            If CardData.CardSubType = RelayCardType.NO_Ven Then
                ConvertDataFromCardAttributeToDataTable("N.O.Vent", dg_table, CardData, row)
            End If
            If CardData.CardSubType = RelayCardType.CARD_W_CURRENT Then
                ConvertDataFromCardAttributeToDataTable("WINCH CURR", dg_table, CardData, row)
            End If

        Next


    End Sub

    ''' <summary>
    ''' Fills one grid row for a card and then advances row, so consecutive calls fill consecutive
    ''' rows.
    ''' </summary>
    Public Sub ConvertDataFromCardAttributeToDataTable(ByVal CardName As String, ByRef dg_table As datagridTable, ByVal CardAttributes As CardAttribute, ByRef row As Integer, Optional ByVal index As Integer = 0)

        Dim box_number As String
        Dim box_name As String = "LangKey_Main"

        ' Index 0 means no override: the displayed number is CardEnumNum + 1, so card 0 shows as
        ' 1; any other index is shown as given.
        If index = 0 Then
            ' The card name gets a "$" prefix before going into the parameters key along with a
            ' space and the number.
            dg_table.AddData(SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String)({String.Format("${0}", CardName), " ", CStr(CardAttributes.CardEnumNum + 1)})), row, ColumnNames.SensorName) 'get the name
        Else
            dg_table.AddData(SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String)({String.Format("${0}", CardName), " ", CStr(index)})), row, ColumnNames.SensorName) 'get the name
        End If

        ' Box 0 is shown as main with an empty number; any other box as extension followed by the
        ' box number.
        If CardAttributes.CardBox = 0 Then
            box_number = ""

        Else
            box_name = "LangKey_Extension"
            box_number = CStr(CardAttributes.CardBox)
        End If
        dg_table.AddData(SetLanguageKey(box_name, New List(Of String)({box_number})), row, ColumnNames.Box)
        ' Slot numbers below 254 are shown 1-based, so slot 2 shows as 3; 254 and above show the
        ' not-available key.
        If CardAttributes.CardSlotNumber < 254 Then
            dg_table.AddData(CardAttributes.CardSlotNumber + 1, row, ColumnNames.Slot)
        Else
            dg_table.AddData(Utilities.LANG_KEY_NA, row, ColumnNames.Slot)
        End If


        ' CardError is cast to CardStatus to pick the status text key.
        dg_table.AddData(m_liststrCardStatus(CType(CardAttributes.CardError, CardStatus)), row, ColumnNames.Status)

        dg_table.AddData(CardAttributes.CardTotalChannels, row, ColumnNames.Channels)

        row += 1

    End Sub


End Class
