' Shows the controller's digital input test data as a grid, in one of two layouts chosen by
' Table_Version. InitializeTable prepares the buffer (version 1) or clears the cache (version 2).
' CopyData then unpacks conv_buf into the digital byte array (version 1) or into per-channel
' records keyed by 1-based channel (version 2). ConvertDataFromStructureToDataTable writes that
' state into the grid, after SetRowsAndColsNum has set the sizes the grid fill loops over.
Imports SolnoLio
Imports DalnoMex
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ControllerConfiguration

Public Class DigitalSensorsTest
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Version 2 cache of per-channel records, keyed by the 1-based channel number that
    ''' CopyDataVer2 computes and UpdateDataGridVer2 looks up.
    ''' </summary>
    Private m_listStructDigitalTestData As New Dictionary(Of Int16, DigitalSensorsStruct)
    Private m_structDigitalTestData As DigitalSensorsStruct
    Private m_intSlotIndex As Int16

    Private m_listObjCardsData As New Dictionary(Of CARD_KIND, List(Of CardAttribute))
    Private digital() As Byte
    Private Num_DigitalInChannels As Byte
    Protected m_intCardNumber As Int16
    Protected m_intSlotNumber As Int16
    Protected m_intBoxNumber As String
    Protected m_strBoxName As String


    Sub New()
        m_intTableCommandID = 123
        _ShowColumnsHeader = True
        m_boolReadTableSizeFromController = True
        m_objDtForDownGrid = New DataTable
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Rows.Add()
    End Sub

    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            DownGridProperties = New GridProperties()
            DownGridProperties.TotalColumns = 1
            DownGridProperties.TotalRows = 1
            DownGridProperties.ColumnsAlignment = New List(Of DataGridViewContentAlignment)
            DownGridProperties.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            DownGridProperties.Data = m_objDtForDownGrid
        End Get
    End Property


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intCardNumber = 0
        m_intSlotIndex = 1
        ' Cleared before Add so that calling InitializeTable again does not throw on the duplicate
        ' DigitalInputs key.
        m_listObjCardsData.Clear()
        m_listObjCardsData.Add(CARD_KIND.DigitalInputs, m_objConfigurator.InstalledCard(CARD_KIND.DigitalInputs))


        Select Case Table_Version
            Case 1
                Num_DigitalInChannels = CByte(m_objConfigurator.TotalDigitalInChannels)
                ReDim digital(Num_DigitalInChannels - 1)
                ' Payload size is the channel count times the size of one digital element; with 16
                ' channels the array holds indices 0 to 15 and the size covers sixteen elements.
                Me.m_intTotalTableDataSize = Num_DigitalInChannels * Utilities.sizeof(digital(0))
            Case 2
                m_listStructDigitalTestData.Clear()
        End Select
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
        End Select

    End Sub
    Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer

        ' One element per channel; the position argument is 1-based, so channel index 0 is read at
        ' position 1.
        For i = 0 To Num_DigitalInChannels - 1
            Utilities.ElementConverter(conv_buf, digital(i), data_direction, i + 1)
        Next

    End Sub
    Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim index As New Integer
        Dim i As Integer = 1
        ' Cleared on every copy so the cache reflects only the latest buffer and Add below does
        ' not meet keys from an earlier read.
        m_listStructDigitalTestData.Clear()
        Dim deviceData As New DeviceID
        Try
            For index = 0 To m_objConfigurator.TotalDigitalInChannels - 1
                m_structDigitalTestData = New DigitalSensorsStruct()
                ' All three reads use DataDirection.to_PC whatever data_direction holds, in the
                ' order channel, pulse, count.
                Utilities.ElementConverterA(conv_buf, m_structDigitalTestData.Absolute_Channel, DataDirection.to_PC, i)
                Utilities.ElementConverterA(conv_buf, m_structDigitalTestData.Pulse, DataDirection.to_PC, i)
                Utilities.ElementConverterA(conv_buf, m_structDigitalTestData.Count, DataDirection.to_PC, i)
                ' The channel from the buffer is made 1-based: a raw 0 becomes key 1, which is the
                ' key UpdateDataGridVer2 asks for on grid row 0.
                m_structDigitalTestData.Absolute_Channel += 1

                ' A non-empty group name means the channel belongs to a device, so its name,
                ' number and group key are filled; otherwise DeviceName gets the none key and
                ' DeviceNumber stays 0.
                If m_objDevicesGroupsManager.GetGroupsNamesByChannelNumber(TypeOfIO.Input, Lang.English, CARD_KIND.DigitalInputs, CShort(m_structDigitalTestData.Absolute_Channel)) <> "" Then
                    'get the device id and fill device
                    deviceData.DeviceID = m_objDevicesGroupsManager.GetDeviceIDByChannel(TypeOfIO.Input, CARD_KIND.DigitalInputs, CShort(m_structDigitalTestData.Absolute_Channel))
                    m_structDigitalTestData.DeviceName = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(deviceData.DeviceID))
                    m_structDigitalTestData.DeviceNumber = CShort(deviceData.DeviceNumber + 1)
                    m_structDigitalTestData.GroupName = m_objDevicesGroupsManager.GroupKeyName(CUInt(deviceData.DeviceID))

                Else
                    m_structDigitalTestData.DeviceName = "LangKey_NONE"
                End If

                ' A repeated channel number makes Add throw; the Catch logs it, the error is
                ' swallowed, and the cache keeps only channels added before that point.
                m_listStructDigitalTestData.Add(CShort(m_structDigitalTestData.Absolute_Channel), m_structDigitalTestData)

            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("Pro-Test-Digital", "CopyDataVer2", CByte(m_intControllerID), m_intTableCommandID, ex.ToString(), 0)
        End Try



    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Version 1 is a single row with one column per channel; version 2 is one row per channel
        ' with four columns: device name, device number, pulse and count.
        Select Case Table_Version
            Case 1
                m_intTableTotalRows = 1
                m_intTableTotalColumns = Num_DigitalInChannels
            Case 2
                m_intTableTotalRows = m_objConfigurator.TotalDigitalInChannels
                m_intTableTotalColumns = 4
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
            Case 2
                UpdateDataGridVer2(dg_table)
        End Select

    End Sub


    Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        ' Fills row 0 only; the bound is m_intTableTotalColumns, so SetRowsAndColsNum must already
        ' have set it to the channel count.
        For i = 0 To m_intTableTotalColumns - 1
            dg_table.AddData(digital(i), 0, i)
        Next

    End Sub


    ''' <summary>
    ''' Walks channels in order and starts a new labelled span whenever the card number or box
    ''' changes, so each card covers the rows of its own channels.
    ''' </summary>
    Private Sub UpdateSecondaryMDTTable()

        Dim lastcardEnumNum As Byte = 0
        Dim lastbox As Byte = 0
        Dim tabNumber As Byte
        Dim cardData As CardAttribute
        Dim box_name As String
        Dim box_number As String
        CleanSecondaryMDTTable()
        For i = 0 To m_objConfigurator.TotalDigitalInChannels - 1
            cardData = m_objConfigurator.GetCardAttributeByChannel(CARD_KIND.DigitalInputs, i + 1)
            ' The card number is compared 1-based against a starting value of 0, so a card whose
            ' CardEnumNum is 0 opens a span on the first channel.
            If (lastcardEnumNum <> cardData.CardEnumNum + 1) Or (lastbox <> cardData.CardBox) Then
                lastcardEnumNum = CByte(cardData.CardEnumNum + 1)
                tabNumber = CByte(cardData.CardSlotNumber + 1)
                lastbox = cardData.CardBox
                If lastbox = 0 Then
                    box_name = "$LangKey_Main"
                    box_number = ""

                Else
                    box_name = "$LangKey_Extension"
                    box_number = lastbox.ToString
                End If

                ' CByte throws OverflowException for a card reporting zero channels, since 0 - 1
                ' is -1.
                Dim numofchannels = CByte(cardData.CardTotalChannels - 1)
                Dim lng_key_card As String

                If tabNumber <> 240 Then
                    Dim arr As New List(Of String)({lastcardEnumNum.ToString(), String.Empty, box_name, box_number, "$LangKey_Slot", CStr(tabNumber)})
                    lng_key_card = SetLanguageKey("LangKey_Card", arr)
                Else
                    Dim arr As New List(Of String)({lastcardEnumNum.ToString(), String.Empty, box_name, box_number, "", ""})
                    lng_key_card = SetLanguageKey("LangKey_Card", arr)
                End If

                ' The span runs from the card's first channel row through that row plus its
                ' channel count minus one; an 8-channel card starting at row 8 covers rows 8 to
                ' 15.
                AddRowToSecondaryMDTTable(i, i + numofchannels, lng_key_card)

            End If
        Next

    End Sub


    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        UpdateSecondaryMDTTable()
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Row i reads key i + 1; a channel missing from the cache, for example after
            ' CopyDataVer2 stopped part-way, throws KeyNotFoundException.
            m_structDigitalTestData = m_listStructDigitalTestData(CShort(i + 1))
            dg_table.AddData(m_structDigitalTestData.DeviceName, i, 0)                  'get device name
            dg_table.AddData(m_structDigitalTestData.DeviceNumber, i, 1)                'get device number
            dg_table.AddData(m_structDigitalTestData.Pulse, i, 2)
            dg_table.AddData(m_structDigitalTestData.Count, i, 3)
        Next

    End Sub


    Public Structure DigitalSensorsStruct
        Public Absolute_Channel As Integer
        Public Pulse As Byte
        Public Count As Integer
        Public DeviceName As String
        Public GroupName As String
        Public DeviceNumber As Short
    End Structure
End Class
