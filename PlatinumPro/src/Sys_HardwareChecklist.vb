' Builds a hardware checklist grid that lists every installed card, grouped by card kind.
' InitializeTable caches the installed card lists per kind from the configurator.
' SetRowsAndColsNum sizes the grid. ConvertDataFromStructureToDataTable then writes a header row
' for each group to the secondary table and fills one grid row per card through
' ConvertDataFromCardAttributeToDataTable, which advances a shared row counter. InitializeTable
' must run before the conversion, because the conversion indexes the dictionary by kind and would
' raise KeyNotFoundException for any kind not yet added.
Imports DalnoMex


Public Class Sys_HardwareChecklist
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Column indices passed to dg_table.AddData; each value is the zero-based grid column
    ''' position.
    ''' </summary>
    Private Enum ColumnNames
        SensorName = 0
        Box = 1
        Slot = 2
        Status = 3
        Channels = 4
    End Enum

    ''' <summary>
    ''' Installed cards keyed by kind; filled by InitializeTable and read by the conversion methods.
    ''' </summary>
    Private m_listObjCardsData As New Dictionary(Of CARD_KIND, List(Of CardAttribute))

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 100
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Clearing first is required because Dictionary.Add throws ArgumentException on a
        ' duplicate key, so a second InitializeTable call would fail without it.
        m_listObjCardsData.Clear()
        m_listObjCardsData.Add(CARD_KIND.RELAY, m_objConfigurator.InstalledCard(CARD_KIND.RELAY))
        m_listObjCardsData.Add(CARD_KIND.ALARM, m_objConfigurator.InstalledCard(CARD_KIND.ALARM))
        m_listObjCardsData.Add(CARD_KIND.AI, m_objConfigurator.InstalledCard(CARD_KIND.AI))
        m_listObjCardsData.Add(CARD_KIND.AO, m_objConfigurator.InstalledCard(CARD_KIND.AO))
        m_listObjCardsData.Add(CARD_KIND.DI, m_objConfigurator.InstalledCard(CARD_KIND.DI))
        m_listObjCardsData.Add(CARD_KIND.PRESSURE, m_objConfigurator.InstalledCard(CARD_KIND.PRESSURE))
        m_listObjCardsData.Add(CARD_KIND.SCALE, m_objConfigurator.InstalledCard(CARD_KIND.SCALE))
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)


    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' One row per installed card plus one extra; for example, 12 installed cards give 13 rows.
        m_intTableTotalRows = m_objConfigurator.TotalCardsInstalled + 1
        m_intTableTotalColumns = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Passed ByRef to the per-card method, which increments it after each card, so each
        ' group's header range starts where the previous group ended.
        Dim rowIndex As Integer = 0

        CleanSecondaryMDTTable()

        ' The header spans rows rowIndex to rowIndex+count-1; for example, three AI cards starting
        ' at row 0 give rows 0 to 2. With no cards the end index is rowIndex-1, below the start.
        ' The label joins the text in row 4, column 12 of m_dtMDTTable with "=" and the kind's
        ' channel total.
        AddRowToSecondaryMDTTable(rowIndex, rowIndex + m_listObjCardsData(CARD_KIND.AI).Count - 1, "LangKey_AnalogInput", m_dtMDTTable.Rows(4)(12) & "=" & m_objConfigurator.TotalAnalogInChannels, "", "", "", "", False)
        ' The groups appear in the order written here (AI, DI, AO, scales, pressure, alarm,
        ' relays), not in the order the dictionary was filled.
        For Each objCardObj As CardAttribute In m_listObjCardsData(CARD_KIND.AI)
            ConvertDataFromCardAttributeToDataTable("LangKey_AnalogInput", dg_table, objCardObj, rowIndex)
        Next

        AddRowToSecondaryMDTTable(rowIndex, rowIndex + m_listObjCardsData(CARD_KIND.DI).Count - 1, "LangKey_DigitalInput", m_dtMDTTable.Rows(4)(12) & "=" & m_objConfigurator.TotalDigitalInChannels, "", "", "", "", False)
        For Each objCardObj As CardAttribute In m_listObjCardsData(CARD_KIND.DI)
            ConvertDataFromCardAttributeToDataTable("LangKey_DigitalInput", dg_table, objCardObj, rowIndex)
        Next

        AddRowToSecondaryMDTTable(rowIndex, rowIndex + m_listObjCardsData(CARD_KIND.AO).Count - 1, "LangKey_AnalogOutput", m_dtMDTTable.Rows(4)(12) & "=" & m_objConfigurator.TotalAnalogOutputChannels, "", "", "", "", False)
        For Each objCardObj As CardAttribute In m_listObjCardsData(CARD_KIND.AO)
            ConvertDataFromCardAttributeToDataTable("LangKey_AnalogOutput", dg_table, objCardObj, rowIndex)
        Next

        AddRowToSecondaryMDTTable(rowIndex, rowIndex + m_listObjCardsData(CARD_KIND.SCALE).Count - 1, "LangKey_Scales", m_dtMDTTable.Rows(4)(12) & "=" & m_objConfigurator.TotalScalesChannels, "", "", "", "", False)
        For Each objCardObj As CardAttribute In m_listObjCardsData(CARD_KIND.SCALE)
            ConvertDataFromCardAttributeToDataTable("LangKey_Scales", dg_table, objCardObj, rowIndex)
        Next

        AddRowToSecondaryMDTTable(rowIndex, rowIndex + m_listObjCardsData(CARD_KIND.PRESSURE).Count - 1, "LangKey_StaticPressure", m_dtMDTTable.Rows(4)(12) & "=" & m_objConfigurator.TotalPressureChannels, "", "", "", "", False)
        For Each objCardObj As CardAttribute In m_listObjCardsData(CARD_KIND.PRESSURE)
            ConvertDataFromCardAttributeToDataTable("LangKey_StaticPressure", dg_table, objCardObj, rowIndex)
        Next

        AddRowToSecondaryMDTTable(rowIndex, rowIndex + m_listObjCardsData(CARD_KIND.ALARM).Count - 1, "LangKey_Alarm", m_dtMDTTable.Rows(4)(12) & "=" & m_objConfigurator.TotalAlarmChannels, "", "", "", "", False)
        For Each objCardObj As CardAttribute In m_listObjCardsData(CARD_KIND.ALARM)
            ConvertDataFromCardAttributeToDataTable("LangKey_Alarm", dg_table, objCardObj, rowIndex)
        Next

        ' Only relay cards of the five subtypes handled below add a row, so only those are counted.
        Dim intRelayRows As Integer = 0
        For Each objCardObj As CardAttribute In m_listObjCardsData(CARD_KIND.RELAY)
            Select Case objCardObj.CardSubType
                Case RelayCardType.NORMALLY_CLOSE, RelayCardType.OK_CURR_NO, RelayCardType.OK_EMER_NC, RelayCardType.NORMALLY_OPEN, RelayCardType.Vent_NO
                    intRelayRows += 1
            End Select
        Next
        ' Uses intRelayRows rather than the relay list count, so the header range covers only the
        ' rows the loop below actually writes; the label total still comes from TotalRelays.
        AddRowToSecondaryMDTTable(rowIndex, rowIndex + intRelayRows - 1, "LangKey_Relays", m_dtMDTTable.Rows(4)(12) & "=" & m_objConfigurator.TotalRelays, "", "", "", "", False)
        ' Each subtype passes its own label; three pass literal text instead of a LangKey_ name,
        ' and all of them receive a "$" prefix in the per-card method.
        For Each objCardObj As CardAttribute In m_listObjCardsData(CARD_KIND.RELAY)
            If objCardObj.CardSubType = RelayCardType.NORMALLY_CLOSE Then
                ConvertDataFromCardAttributeToDataTable("LangKey_NormallyClose", dg_table, objCardObj, rowIndex)
            End If
            If objCardObj.CardSubType = RelayCardType.OK_CURR_NO Then
                ConvertDataFromCardAttributeToDataTable("N.O.Curr.", dg_table, objCardObj, rowIndex)
            End If
            If objCardObj.CardSubType = RelayCardType.OK_EMER_NC Then
                ConvertDataFromCardAttributeToDataTable("N.O.Emergency", dg_table, objCardObj, rowIndex)
            End If
            If objCardObj.CardSubType = RelayCardType.NORMALLY_OPEN Then
                ConvertDataFromCardAttributeToDataTable("LangKey_NormallyOpen", dg_table, objCardObj, rowIndex)
            End If
            If objCardObj.CardSubType = RelayCardType.Vent_NO Then
                ConvertDataFromCardAttributeToDataTable("N.O.Vent", dg_table, objCardObj, rowIndex)
            End If

        Next

        ' Runs once, after every group and card row has been added.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Writes the name, box and slot cells for one card at the given row, then increments row so
    ''' the caller's counter moves on. The name uses key LangKey_ParametersOnly_3 with "$"+CardName,
    ''' a space and a 1-based card number, so CardEnumNum 0 shows as 1.
    ''' </summary>
    Public Sub ConvertDataFromCardAttributeToDataTable(ByVal CardName As String, ByRef dg_table As datagridTable, ByVal CardAttributes As CardAttribute, ByRef row As Integer)

        Dim strExt As String, LangKeyExp As String = "$LangKey_Main"

        dg_table.AddData(SetLanguageKey("LangKey_ParametersOnly_3", New List(Of String) _
                                            ({String.Format("${0}", CardName), " ", (CardAttributes.CardEnumNum + 1).ToString})), row, ColumnNames.SensorName)

        ' Box 0 keeps "$LangKey_Main" with an empty parameter; any other box uses
        ' "$LangKey_Extension" with the box number, so box 2 passes "2".
        If CardAttributes.CardBox = 0 Then
            strExt = ""
        Else
            LangKeyExp = "$LangKey_Extension"
            strExt = CardAttributes.CardBox.ToString
        End If

        dg_table.AddData(SetLanguageKey(LangKeyExp, New List(Of String) _
                                           ({strExt})), row, ColumnNames.Box)
        ' Slots are shown 1-based, so slot 0 shows as 1; values of 254 and above show the NA
        ' language key.
        If CardAttributes.CardSlotNumber < 254 Then
            dg_table.AddData(CardAttributes.CardSlotNumber + 1, row, ColumnNames.Slot)
        Else
            dg_table.AddData(Utilities.LANG_KEY_NA, row, ColumnNames.Slot)
        End If

        ' This increment is what advances rowIndex in ConvertDataFromStructureToDataTable between
        ' cards.
        row += 1

    End Sub

    ''' <summary>
    ''' Only delegates to the base implementation.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Return MyBase.TableMenuCanBeDisplay()
    End Function

End Class
