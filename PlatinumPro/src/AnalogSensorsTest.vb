' Reads live analog-input readings from the controller with table command 122 and shows them in a
' grid whose layout depends on Table_Version. Version 1 keeps one Int16 reading per channel in
' m_listStructanalog and shows the channel number and the reading. Version 2 decodes a four-field
' record per channel into m_listStructanalogVer2, keyed by one-based channel, and adds the
' attached device's name, number and group. It then shows five columns plus a secondary table of
' per-card channel ranges. CopyData must run before ConvertDataFromStructureToDataTable, because
' the grid builders index the collections filled there. The first version-2 read is also kept in
' m_listForGrid2, which UpdateRelayStatus uses to describe the selected row's card and channel in
' a one-cell lower grid.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio.cVelvonoTable
Imports System.Math
Public Class AnalogSensorsTest
    Inherits cPlatinumProTable


    Private AnalogSensors As AnalogSensorsStruct
    ''' <summary>
    ''' Version-1 readings, where the list index is the zero-based channel.
    ''' </summary>
    Protected m_listStructanalog As New List(Of Int16)
    Private m_listObjCardsData As New Dictionary(Of CARD_KIND, List(Of CardAttribute))
    ''' <summary>
    ''' Version-2 records keyed by Absolute_Channel after its +1 shift, so channels 0 to N-1 from
    ''' the controller become keys 1 to N, which UpdateDataGridVer2 expects.
    ''' </summary>
    Private m_listStructanalogVer2 As New Dictionary(Of Int16, AnalogSensorsStruct)
    ''' <summary>
    ''' Snapshot of the first version-2 read; it stays Nothing until then, and later reads leave it
    ''' unchanged.
    ''' </summary>
    Private m_listForGrid2 As Dictionary(Of Int16, AnalogSensorsStruct)
    Private m_intSlotIndex As Int16

    Public Sub New()
        m_intTableCommandID = 122
        _ShowColumnsHeader = True

        m_boolRefreshTable = True
        m_boolReadTableSizeFromController = True
        ' One column and one row, so UpdateRelayStatus can write Rows(0).Item(0) without adding
        ' them.
        m_objDtForDownGrid = New DataTable
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Rows.Add()

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intCardNumber = 0
        m_intSlotIndex = 1
        m_listObjCardsData.Clear()
        ' Caches the installed IO cards for this controller.
        m_listObjCardsData.Add(CARD_KIND.IO, m_objConfigurator.InstalledCard(CARD_KIND.IO))


        m_listStructanalog.Clear()
        m_listStructanalogVer2.Clear()
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Any other version copies nothing.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)

        End Select
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim intElementNumber As Integer = 1

        Dim sensorValue As Int16
        m_listStructanalog.Clear()
        Try
            For temp_index = 0 To m_objConfigurator.TotalAnalogInChannels - 1


                ' Always decodes in the FromControllerToTable direction whatever data_direction
                ' says, one element per call.
                ElementConverterA(conv_buf, sensorValue, DataDirection.FromControllerToTable, intElementNumber)

                m_listStructanalog.Add(sensorValue)
            Next
        Catch ex As Exception
            ' The list keeps only the channels read before the failure.
            Utilities.WriteErrorToFile("Pro-Test-AnalogSensorsTest", "CopyDataVer1", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)

        Dim intElementNumber As Integer = 1

        Dim uintdeviceID As DeviceID

        m_listStructanalogVer2.Clear()
        Try
            For temp_index = 0 To m_objConfigurator.TotalAnalogInChannels - 1

                ' A fresh record per channel, so DeviceNumber and GroupName from the previous
                ' channel never carry over into an ungrouped one.
                m_StructAnalogVer2 = New AnalogSensorsStruct()

                ' The four fields are decoded in this fixed order: channel, A/D count, value,
                ' calibration factor.
                ElementConverterA(conv_buf, m_StructAnalogVer2.Absolute_Channel, DataDirection.FromControllerToTable, intElementNumber)

                ElementConverterA(conv_buf, m_StructAnalogVer2.AD, DataDirection.FromControllerToTable, intElementNumber)

                ElementConverterA(conv_buf, m_StructAnalogVer2.Value, DataDirection.FromControllerToTable, intElementNumber)

                ElementConverterA(conv_buf, m_StructAnalogVer2.CalibFactor, DataDirection.FromControllerToTable, intElementNumber)
                ' Shifts the channel up by one, so a received 0 becomes key and display channel 1.
                m_StructAnalogVer2.Absolute_Channel += 1


                ' A channel with no group gets the LangKey_NONE name and keeps DeviceNumber and
                ' GroupName as Nothing.
                If m_objDevicesGroupsManager.GetGroupsNamesByChannelNumber(TypeOfIO.AnalogInput, DalnoMex.Lang.ENGLISH, CARD_KIND.IO, m_StructAnalogVer2.Absolute_Channel) <> "" Then
                    uintdeviceID.DeviceID = m_objDevicesGroupsManager.GetDeviceIDByChannel(TypeOfIO.AnalogInput, CARD_KIND.IO, m_StructAnalogVer2.Absolute_Channel)
                    m_StructAnalogVer2.DeviceName = m_objDevicesGroupsManager.GroupNameForDisplay(uintdeviceID.DeviceID)
                    m_StructAnalogVer2.DeviceNumber = uintdeviceID.DeviceNumber + 1
                    m_StructAnalogVer2.GroupName = m_objDevicesGroupsManager.GroupKeyName(uintdeviceID.DeviceID)
                Else
                    m_StructAnalogVer2.DeviceName = "LangKey_NONE"
                End If
                ' A repeated channel throws here, and the catch below skips the remaining channels
                ' and the m_listForGrid2 snapshot.
                m_listStructanalogVer2.Add(m_StructAnalogVer2.Absolute_Channel, m_StructAnalogVer2)
            Next
            ' Only the first successful read fills the snapshot.
            If m_listForGrid2 Is Nothing Then
                m_listForGrid2 = New Dictionary(Of Int16, AnalogSensorsStruct)
                For Each listitem In m_listStructanalogVer2
                    m_listForGrid2.Add(listitem.Key, listitem.Value)
                Next

            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("Pro-Test-AnalogSensorsTest", "CopyDataVer2", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = m_objConfigurator.TotalAnalogInChannels

        Select Case Table_Version
            Case 1
                ' Channel number and reading.
                m_intTableTotalColumns = 2
            Case 2
                ' Channel, device name, device number, A/D count and value.
                m_intTableTotalColumns = 5
        End Select

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
            Case 2
                UpdateDataGridVer2(dg_table)
        End Select

    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim intDeviceIndex As Integer
        For intDeviceIndex = 0 To m_intTableTotalRows - 1
            ' Column 0 shows the one-based row number, so row 0 shows 1.
            dg_table.AddData(intDeviceIndex + 1, intDeviceIndex, 0)
            dg_table.AddData(m_listStructanalog(intDeviceIndex), intDeviceIndex, 1)
        Next


    End Sub
    Private Sub UpdateSecondaryMDTTable()
        Dim intCardIndex As Integer = 0

        Try
            Dim intPreCardEnumNum As Byte = 0
            Dim intPreCardBox As Byte = 0
            Dim strBoxName As String
            Dim intCardSlotNumber As Byte
            Dim strBoxNum As String


            Dim cardAttribute As CardAttribute
            Dim cardsAttributes As IEnumerable(Of CardAttribute) = m_objHardwareSetup.GetCardsAttributes(CARD_KIND.IO)

            Dim intCardLastChannel As Byte
            Dim intCardFirstChannel As Integer = 0
            ' Emptied first, so rows do not pile up across refreshes.
            CleanSecondaryMDTTable()

            For intCardIndex = 0 To cardsAttributes.Count - 1

                cardAttribute = cardsAttributes(intCardIndex)
                ' A row is added only when the card number or box differs from the previous entry;
                ' the number starts at 0, so a first card with enum 0 (stored as 1) always opens a
                ' row.
                If intPreCardEnumNum <> cardAttribute.CardEnumNum + 1 Or intPreCardBox <> cardAttribute.CardBox Then

                    intPreCardEnumNum = cardAttribute.CardEnumNum + 1

                    intCardSlotNumber = cardAttribute.CardSlotNumber + 1
                    intPreCardBox = cardAttribute.CardBox
                    ' Box 0 is the main unit and gets no box number; any other box is an extension
                    ' labelled with its number.
                    If intPreCardBox = 0 Then
                        strBoxName = "$LangKey_Main"
                        strBoxNum = ""
                    Else
                        strBoxName = "$LangKey_Extension"
                        strBoxNum = intPreCardBox
                    End If


                    ' Byte arithmetic, so a card reporting 0 channels throws, and the catch skips
                    ' all remaining cards.
                    intCardLastChannel = cardAttribute.CardTotalChannels - 1

                    ' With cards of 8 and 4 channels, the rows cover channels 0–7 and 8–11.
                    AddRowToSecondaryMDTTable(intCardFirstChannel, intCardFirstChannel + intCardLastChannel, _
                     SetLanguageKey("LangKey_Card", New List(Of String)({intPreCardEnumNum.ToString, String.Empty, strBoxName, strBoxNum, "$LangKey_Slot", intCardSlotNumber.ToString})))
                End If
                ' Advances for every entry, even when no row was added for it.
                intCardFirstChannel += cardAttribute.CardTotalChannels

            Next intCardIndex


        Catch ex As Exception
            Utilities.WriteErrorToFile("", "UpdateSecondaryMDTTable", m_intControllerID, 0, ex.ToString)
        End Try


    End Sub
    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        Dim intDeviceIndex As Integer

        ' The card table is rebuilt on every grid refresh.
        UpdateSecondaryMDTTable()
        For intDeviceIndex = 0 To m_intTableTotalRows - 1
            ' Row i reads key i+1; a missing key throws, and nothing here catches it.
            dg_table.AddData(m_listStructanalogVer2(intDeviceIndex + 1).Absolute_Channel, intDeviceIndex, 0)
            dg_table.AddData(m_listStructanalogVer2(intDeviceIndex + 1).DeviceName, intDeviceIndex, 1)
            dg_table.AddData(m_listStructanalogVer2(intDeviceIndex + 1).DeviceNumber, intDeviceIndex, 2)
            dg_table.AddData(m_listStructanalogVer2(intDeviceIndex + 1).AD, intDeviceIndex, 3)

            ' Temperature values go through TempToViewNew; all others are rounded to a whole
            ' number, so 12.6 shows as "13".
            If m_listStructanalogVer2(intDeviceIndex + 1).GroupName = "Temperature" Then
                dg_table.AddData(TempToViewNew(m_listStructanalogVer2(intDeviceIndex + 1).Value, False), intDeviceIndex, 4)

            Else
                dg_table.AddData(String.Format("{0:0}", m_listStructanalogVer2(intDeviceIndex + 1).Value), intDeviceIndex, 4)

            End If


        Next
    End Sub
    ''' <summary>
    ''' Grid edits are never copied back; the table only displays controller readings.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    ''' <summary>
    ''' Working record for CopyDataVer2, held as Object.
    ''' </summary>
    Protected m_StructAnalogVer2 As Object
    Protected m_intCardNumber As Int16
    Protected m_intSlotNumber As Short
    Protected m_intBoxNumber As String
    Protected m_strBoxName As String
    Protected m_intCardChannelNumber As Integer

    Private m_intDownGridWidth As Int16
    Private m_strDownGridString As String


    Protected m_objGetStringLengthInPixelFunc As Func(Of String, Int16)
    Protected m_objActualGridWidthFunc As Func(Of Int16)
    Protected Overridable Sub UpdateRelayStatus(ByVal GridData As GridProperties)
        Dim objDownGridData As GridProperties
        ' Grid row 0 maps to key 1. Selecting the channel already shown does nothing. This
        ' requires m_listForGrid2 to have been filled by CopyDataVer2.
        If m_intCardChannelNumber = m_listForGrid2(GridData.EditedCellRow + 1).Absolute_Channel Then
            Exit Sub
        End If
        m_intCardChannelNumber = m_listForGrid2(GridData.EditedCellRow + 1).Absolute_Channel

        ' The card number is zero-based and is shown plus one.
        m_intCardNumber = m_objConfigurator.CardEnumNumberByChannel(CARD_KIND.IO, m_listForGrid2(GridData.EditedCellRow + 1).Absolute_Channel)
        objDownGridData = New GridProperties()
        ' Row 0 on channel 1 of card 0 gives "Card: 1  Channel: 1".
        m_strDownGridString = "Card: " & (m_intCardNumber + 1) & "  Channel: " & m_intCardChannelNumber


        m_objDtForDownGrid.Rows(0).Item(0) = m_strDownGridString
        objDownGridData.Data = m_objDtForDownGrid
        m_objDtForDownGrid.Rows(0).Item(0) = m_strDownGridString

    End Sub

    Public Structure AnalogSensorsStruct
        ''' <summary>
        ''' One-based after CopyDataVer2.
        ''' </summary>
        Dim Absolute_Channel As Int32
        Dim AD As Int16
        Dim Value As Single
        Dim CalibFactor As Single
        Dim DeviceName As String
        ''' <summary>
        ''' Holds the one-based device number as text.
        ''' </summary>
        Dim DeviceNumber As String
        Dim GroupName As String

    End Structure
End Class
