' Holds one fixed-size record per current-sense relay channel and moves it between the
' controller's byte buffer and an editable grid. CopyDataForReceive parses the buffer into
' m_objListRelayCurrent, keyed and sorted by relay number. ConvertDataFromStructureToDataTable
' shows that list in the grid. CheckValidation and GetMinMaxValue limit the Min and Max columns
' relative to Nominal, UpdateStruct writes grid edits back, and CopyDataForTransmit serializes the
' list again. Every step maps grid row i to the i-th relay in ascending order, so a receive must
' fill the list before it is displayed, validated or updated.
Imports DalnoMex

Public Class RelayCurrentBase
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Keyed by the relay byte, so iteration and grid rows follow ascending relay number rather
    ''' than buffer order; Add throws on a repeated relay number.
    ''' </summary>
    Protected m_objListRelayCurrent As New SortedList(Of Integer, CompleteRelayCurrentRecord)
    ''' <summary>
    ''' Scratch record shared by all methods; being a structure, reading it from the list gives a
    ''' copy.
    ''' </summary>
    Protected m_objRelayCurrentData As CompleteRelayCurrentRecord
    Private m_listStrVoltCombo As New List(Of String)(New String() {"110", "220"})
    ''' <summary>
    ''' Grid column indexes: 0 relay, 1 device group, 2 device number, then these; voltage (6) comes
    ''' before alarm (7).
    ''' </summary>
    Private Const MIN_COLUMN As Byte = 3
    Private Const NOMINAL_COLUMN As Byte = 4
    Private Const MAX_COLUMN As Byte = 5
    Private Const ALARM_COLUMN As Byte = 7
    Private Const VOLT_COLUMN As Byte = 6

    ''' <summary>
    ''' Set to True in CopyDataForReceive once any channel reports a device; this class never sets
    ''' it back to False.
    ''' </summary>
    Private m_boolDeviceConnectedInCard As Boolean = False

    Public Sub New()
        MyBase.New()
        ' Command identifier for this table, also written into the error log entries below.
        m_intTableCommandID = 25
        _ShowColumnsHeader = True

        enable_send_to = True
        ' Len of the structure sums its field sizes: five Singles, one Integer and four Bytes give
        ' 28 bytes per row.
        m_intRecordSize = Len(New RelayCurrent_Struct)
    End Sub
    Public Overrides Function TableMenuCanBeDisplay() As String

        ' A non-empty return is a language key that blocks the menu; the empty string means it can
        ' be shown.
        If m_objConfigurator.TotalCurrentSenseRelaysCard = 0 Then
            Return "PP_CurrentSenseCardNoIstalled"
        End If

        Return String.Empty
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet)
        ' Rows = cards × channels per card; for example, 2 cards with 8 channels give 16 rows and
        ' 16 × 28 = 448 data bytes.
        m_intTableTotalRows = m_objConfigurator.TotalCurrentSenseRelaysCard * m_objConfigurator.NumberOfChannelsPerCard(CARD_KIND.AC_Current)
        m_intTotalTableDataSize = m_intRecordSize * m_intTableTotalRows
    End Sub

#Region "Create and Update Structurs/datatable"
    Protected Overrides Sub CopyDataForReceive()
        ' Each read uses the same running index, so the call order must match the field layout and
        ' the order in CopyDataForTransmit.
        Dim index As Integer = 1 'skip the command byte
        Try
            ' Cleared first so a repeated receive does not collide with relay keys from the
            ' previous one.
            m_objListRelayCurrent.Clear()

            For i = 0 To m_intTableTotalRows - 1
                ' Resets the record so IsAuger and every field start from default values for this
                ' row.
                m_objRelayCurrentData = Nothing
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Cal_off, DataDirection.FromByteArray, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Cal_on, DataDirection.FromByteArray, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Nominal, DataDirection.FromByteArray, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Min, DataDirection.FromByteArray, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Max, DataDirection.FromByteArray, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.DeviceId, DataDirection.FromByteArray, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Relay, DataDirection.FromByteArray, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Alarm, DataDirection.FromByteArray, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Voltage, DataDirection.FromByteArray, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Calibrated, DataDirection.FromByteArray, index)

                m_objRelayCurrentData.IsAuger = False
                ' A channel counts as auger-driven only when its assigned device's display group
                ' name is exactly "Auger"; this lowers the allowed Min bound.
                If m_objRelayCurrentData.ControllerData.DeviceId <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                    m_boolDeviceConnectedInCard = True
                    If m_objDevicesGroupsManager.GroupNameForDisplay(m_objRelayCurrentData.ControllerData.DeviceId) = "Auger" Then
                        m_objRelayCurrentData.IsAuger = True
                    End If
                End If

                ' A repeated relay number makes Add throw; the Catch below logs it and rethrows,
                ' leaving the list only partly filled.
                m_objListRelayCurrent.Add(m_objRelayCurrentData.ControllerData.Relay, m_objRelayCurrentData)
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("RelayCurrent", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw ex
        End Try
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        Dim index As Integer = 1
        Try
            Dim j As Integer
            For i = 0 To m_intTableTotalRows - 1
                ' Values are taken in ascending relay order, so the buffer is written sorted by
                ' relay even if it arrived in another order; j always equals i.
                m_objRelayCurrentData = m_objListRelayCurrent.Values(j)
                j += 1
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Cal_off, DataDirection.FromObject, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Cal_on, DataDirection.FromObject, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Nominal, DataDirection.FromObject, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Min, DataDirection.FromObject, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Max, DataDirection.FromObject, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.DeviceId, DataDirection.FromObject, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Relay, DataDirection.FromObject, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Alarm, DataDirection.FromObject, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Voltage, DataDirection.FromObject, index)
                Utilities.ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Calibrated, DataDirection.FromObject, index)
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("RelayCurrent", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw ex
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Eight columns, indexes 0 to 7, matching the column constants and AddData calls.
        m_intTableTotalColumns = 8
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim groupName As String = Utilities.LANG_KEY_NONE
        Dim deviceNum As String = ""

        For index = 0 To m_intTableTotalRows - 1
            ' Row index selects the index-th smallest relay key; relays received as 5, 2 and 9
            ' appear as rows for 2, 5 and 9.
            m_objRelayCurrentData = m_objListRelayCurrent(m_objListRelayCurrent.Keys(index))

            dg_table.AddData(m_objRelayCurrentData.ControllerData.Relay, index, 0)

            If m_objRelayCurrentData.ControllerData.DeviceId <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then

                ' The prefix turns the group name into a language key, such as "DeviceGroup_"
                ' followed by the group's display name.
                groupName = String.Format("{0}{1}", "DeviceGroup_", m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_objRelayCurrentData.ControllerData.DeviceId)))
                dg_table.AddData(groupName, index, 1)

                deviceNum = m_objDevicesGroupsManager.DeviceNumber(m_objRelayCurrentData.ControllerData.DeviceId)
                dg_table.AddData(deviceNum, index, 2)
            Else
                ' Unassigned channels show the none key with a blank device number.
                dg_table.AddData("LangKey_NONE", index, 1)
                dg_table.AddData("", index, 2)
            End If

            dg_table.AddData(m_objRelayCurrentData.ControllerData.Min, index, 3)
            dg_table.AddData(m_objRelayCurrentData.ControllerData.Nominal, index, 4)
            dg_table.AddData(m_objRelayCurrentData.ControllerData.Max, index, 5)
            dg_table.AddData(m_objRelayCurrentData.ControllerData.Alarm, index, 7)
            dg_table.AddData(m_objRelayCurrentData.ControllerData.Voltage, index, 6)
        Next

        'Udate the help_array
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        For index = 0 To m_intTableTotalRows - 1
            ' The record is a copy, so it is edited, then removed and re-added under the same
            ' relay key; the key is unchanged, so row positions stay aligned during the loop.
            m_objRelayCurrentData = m_objListRelayCurrent.Values(index)
            m_objListRelayCurrent.Remove(m_objListRelayCurrent.Keys(index))
            ' Only Min, Nominal, Max, Alarm and Voltage come from the grid; relay, device and
            ' calibration fields keep their received values.
            m_objRelayCurrentData.ControllerData.Min = CSng(dg_table.Item(index, MIN_COLUMN, Nothing))
            m_objRelayCurrentData.ControllerData.Nominal = CSng(dg_table.Item(index, NOMINAL_COLUMN, Nothing))
            m_objRelayCurrentData.ControllerData.Max = CSng(dg_table.Item(index, MAX_COLUMN, Nothing))
            m_objRelayCurrentData.ControllerData.Alarm = CByte(dg_table.Item(index, ALARM_COLUMN, Nothing))
            m_objRelayCurrentData.ControllerData.Voltage = CByte(dg_table.Item(index, VOLT_COLUMN, Nothing))

            m_objListRelayCurrent.Add(m_objRelayCurrentData.ControllerData.Relay, m_objRelayCurrentData)
        Next
    End Sub
#End Region


#Region "CheckValidation and MinMaxValue"
    ''' <summary>
    ''' Bounds depend on the row's Nominal cell and are strings with one decimal; for Nominal 10,
    ''' Min allows 7.0–9.0 (auger 0–9.0) and Max allows 11.0–13.0. Other columns get 0 and 0.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' row_num must index an existing record, so the list has to be filled first.
        Dim IsAuger = m_objListRelayCurrent(m_objListRelayCurrent.Keys(row_num)).IsAuger
        Dim nominal = dt_table(row_num)(NOMINAL_COLUMN)

        Select Case col_num
            Case MIN_COLUMN
                If IsAuger Then
                    m_objNumricMinMaxValue.MinValue = 0
                Else
                    m_objNumricMinMaxValue.MinValue = String.Format("{0:0.0}", nominal * 0.7)
                End If
                m_objNumricMinMaxValue.MaxValue = String.Format("{0:0.0}", 0.9 * nominal)
            Case MAX_COLUMN
                m_objNumricMinMaxValue.MinValue = String.Format("{0:0.0}", 1.1 * nominal)
                m_objNumricMinMaxValue.MaxValue = String.Format("{0:0.0}", 1.3 * nominal)

        End Select


        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Works on a copy of the pre-change table: it takes Nominal from column 4 of that copy,
    ''' applies the same bounds as GetMinMaxValue, and either restores the old cell or stores the
    ''' new value in both the copy and help_array.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim min As Object = 0
        Dim max As Object = 0
        Dim IsAuger = m_objListRelayCurrent(m_objListRelayCurrent.Keys(row_num)).IsAuger
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""
        Dim nominal = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(4)

        ' Returns early when default validation fails, without storing the value or running the
        ' range check.
        If MyBase.CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR Then
            Return m_objCheckValidationResult
        End If

        ' Columns other than Min and Max keep min and max at 0.
        Select Case col_num
            Case MIN_COLUMN
                If IsAuger Then
                    min = 0
                Else
                    min = String.Format("{0:0.0}", nominal * 0.7)
                End If

                max = String.Format("{0:0.0}", 0.9 * nominal)
            Case MAX_COLUMN
                min = String.Format("{0:0.0}", 1.1 * nominal)
                max = String.Format("{0:0.0}", 1.3 * nominal)
        End Select

        If Not Utilities.CheckMinMaxValue(value, min, max) Then
            ' Out-of-range values are rejected only for columns up to MAX_COLUMN; Voltage and
            ' Alarm ignore the range result and are accepted.
            If col_num <= MAX_COLUMN Then
                m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.INVALID_RANGE
                m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg" '"Value out of range."
                ' The cell is restored from help_array, so the grid returns to the last accepted
                ' value.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

        help_array(row_num, col_num) = value
        Return m_objCheckValidationResult
    End Function

#End Region

    ''' <summary>
    ''' Builds the secondary table with one row per installed current-sense card, each covering that
    ''' card's span of channel indexes; cards with 8 and 4 channels give spans 0–7 and 8–11. Any
    ''' exception returns False.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try


            Dim relayCurrentCard As IEnumerable(Of CardAttribute)

            'select all relay/current card from the customer
            'installed card
            relayCurrentCard = _
                    From card As CardAttribute In m_objConfigurator.InstalledCard(CARD_KIND.AC_Current) _
                    Where card.CardSubType = RelayCardType.CurrentSense Or card.CardSubType = RelayCardType.CurrentSense_8


            Dim channelIndex As Integer = 0
            Dim LetterAttach As String

            ' The table is reset and cleaned before rows are added, so repeated calls do not stack
            ' old rows.
            m_dtSecondaryMDTTable.Reset()


            CleanSecondaryMDTTable()
            For Each card As CardAttribute In relayCurrentCard

                LetterAttach = "$LangKey_Main"
                ' A non-zero CardBox selects the extension label instead of main.
                If card.CardBox Then LetterAttach = "$LangKey_Extension"

                ' Language-key parameters: 1-based card number, an empty slot, the main/extension
                ' key, 1-based box number, the slot key and 1-based slot number.
                Dim newRowName = SetLanguageKey("LangKey_Card", New List(Of String)(New String() {(card.CardEnumNum + 1).ToString, String.Empty, LetterAttach, (card.CardBox + 1).ToString, "$LangKey_Slot", (card.CardSlotNumber + 1).ToString}))

                AddRowToSecondaryMDTTable(channelIndex, (channelIndex + card.CardTotalChannels - 1), newRowName, String.Empty, String.Empty, "", "", "")
                ' Running start index, so each card's span begins right after the previous card's
                ' last channel.
                channelIndex += card.CardTotalChannels


            Next


            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

#Region "Inner Classes scopes"
    ''' <summary>
    ''' Pairs the controller record with IsAuger, which is derived on receive and never written to
    ''' the buffer.
    ''' </summary>
    Protected Structure CompleteRelayCurrentRecord
        Public ControllerData As RelayCurrent_Struct
        Public IsAuger As Boolean
    End Structure
    ''' <summary>
    ''' Field order and sizes must match the conversion order in both CopyData methods and the
    ''' 28-byte record length used by m_intRecordSize.
    ''' </summary>
    Protected Structure RelayCurrent_Struct
        Dim Cal_off As Single
        Dim Cal_on As Single
        Dim Nominal As Single
        Dim Min As Single
        Dim Max As Single
        Dim DeviceId As Integer
        Dim Relay As Byte
        Dim Alarm As Byte
        Dim Voltage As Byte
        Dim Calibrated As Byte
    End Structure
#End Region
End Class
