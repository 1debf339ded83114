' Two table classes for the scale card. ScaleLayout builds one record per scale-card channel in
' UpdateStruct: the device chosen for that channel and a zero-based channel index.
' CopyDataForTransmit then packs the assigned records into conv_buf for sending, so UpdateStruct
' has to run first. ScaleTest is a read-only test view. InitializeTable sizes the expected reply
' from the memory version and card subtypes and picks the status wording, and CopyDataForReceive
' unpacks one record per channel in a layout chosen by Table_Version. SetRowsAndColsNum,
' PrepareSecondaryMDT and ConvertDataFromStructureToDataTable turn those records into grid rows,
' steered by the PRO_Controllers, ScaleXL and TotalChannel fields that InitializeTable sets.
Imports DevicesGroupsManager
Imports DalnoMex

Public Class ScaleLayout
    Inherits cPlatinumProDevicesTableBaseClass


    ''' <summary>
    ''' One transmitted record; CopyDataForTransmit writes DeviceID first and ChannelNumber second
    ''' for each record.
    ''' </summary>
    Protected Structure structScaleLayout
        Dim DeviceID As Integer
        Dim ChannelNumber As Int16
    End Structure

    Protected m_structScalelayOut As structScaleLayout
    ''' <summary>
    ''' UpdateStruct fills this with one entry per scale-card channel, in channel order.
    ''' CopyDataForTransmit indexes it by position, so a list shorter than the channel count makes
    ''' that loop throw.
    ''' </summary>
    Protected m_listObjScalelayOut As New List(Of structScaleLayout)

    Sub New()
        MyBase.New()
        CardKind = CARD_KIND.SCALE_CARD
        IOType = DeviceIOType.OUTPUT_DEVICE
        TypeOfIO = TypeOfIO.Output_IO
        m_intTableCommandID = 56
        m_boolSiloSelected = False
        ' Len of the structure gives its stored size, a 4-byte Integer plus a 2-byte Int16; the
        ' field only has to exist here, not hold data.
        m_intRecordSize = Len(m_structScalelayOut)
    End Sub

#Region " ICardLayout Shared properties "
    Protected Overrides Property CardKind As CARD_KIND

    Protected Overrides Property IOType As DeviceIOType

    Protected Overrides Property ListDeviceDataForCard As List(Of Object)

    Protected Overrides Property TableStructData As Object

    Protected Overrides Property TypeOfIO As TypeOfIO

#End Region

#Region " Overloaded functions "
    ''' <summary>
    ''' Walks channels 1 through the scale-card channel count and returns True at the first channel
    ''' whose selected device belongs to the silo group; with zero channels it returns False.
    ''' </summary>
    Public ReadOnly Property IsSiloDefined() As Boolean
        Get
            Dim objDeviceID As DeviceID
            For intChannel As Integer = 1 To m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD)
                objDeviceID.DeviceID = m_objHelper.SelectedDeviceIDByChannel(intChannel)
                If objDeviceID.GroupID = DevicesGroups.DEV_GROUP_SILO Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' An empty string means the menu may be shown; otherwise the returned language key explains
    ''' why not.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Return IIf(m_objConfigurator.TotalCards(CARD_KIND.SCALE_CARD) = 0, "LangKey_ScaleCardIsNotInstalled", String.Empty)
    End Function

    Protected Overrides Sub CopyDataForTransmit()

        ' Writing starts at position 1 of conv_buf, and both calls share intBufferIndex, so each
        ' record follows the previous one without gaps.
        Dim intBufferIndex As Integer = 1
        ReDim conv_buf(TableSize)

        For i As Integer = 0 To m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD) - 1
            m_structScalelayOut = m_listObjScalelayOut(i)
            ' Channels with no device (0 or the manager's none ID) are skipped, so packed records
            ' stay contiguous and unused trailing space keeps the value ReDim gave it. For
            ' example, with devices only on channels 1 and 3, the buffer holds (dev1, 0) then
            ' (dev3, 2).
            If m_structScalelayOut.DeviceID <> 0 AndAlso m_structScalelayOut.DeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                ElementConverterA(conv_buf, m_structScalelayOut.DeviceID, DataDirection.DATA_TRANSMITTED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScalelayOut.ChannelNumber, DataDirection.DATA_TRANSMITTED, intBufferIndex)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch, so each call replaces the previous layout rather than
    ''' appending to it; dg_table is not read, and the values come from the helper's per-channel
    ''' selection.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_listObjScalelayOut.Clear()
        For intChannel As Integer = 1 To m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD)
            m_structScalelayOut = New structScaleLayout
            m_intChannelNumber = intChannel
            ' The helper is queried with the 1-based channel, while the record stores it 0-based,
            ' so channel 1 becomes 0.
            m_structScalelayOut.ChannelNumber = m_intChannelNumber - 1
            m_structScalelayOut.DeviceID = m_objHelper.SelectedDeviceIDByChannel(m_intChannelNumber)
            m_listObjScalelayOut.Add(m_structScalelayOut)
        Next
    End Sub

#End Region

End Class

Public Class ScaleTest
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Column positions used by ConvertDataFromStructureToDataTable; the enum values 0 to 3 are the
    ''' grid column indexes.
    ''' </summary>
    Private Enum ColumnNames
        Type
        Weight
        A_to_D
        Status
    End Enum

    ''' <summary>
    ''' Receive record. CopyDataForReceiveVer2 and Ver3 read all five fields in declaration order;
    ''' Ver1 reads only DeviceID, A_to_D_Read and Channel.
    ''' </summary>
    Private Structure structScaleTest
        Dim DeviceID As Integer
        Dim Weight As Single
        Dim A_to_D_Read As UInt16
        Dim Channel As Byte
        Dim scaleStatus As Byte
    End Structure

    Sub New()

        MyBase.New()

        m_intTableCommandID = 90
        _ShowColumnsHeader = True

    End Sub

    Private m_structScaleTest As structScaleTest
    ''' <summary>
    ''' Holds boxed structScaleTest copies, indexed by grid row number; their members are reached
    ''' late-bound.
    ''' </summary>
    Private m_listObjScalesTestData As New List(Of Object)
    ''' <summary>
    ''' Status texts used when Table_Version is 1, where the status comes from the card's own
    ''' attribute. The next dictionary serves later versions, where the status byte comes from the
    ''' controller.
    ''' </summary>
    Private m_liststrCardStatus As New Dictionary(Of CardStatus, String)
    Private m_liststrCardStatusFromController As New Dictionary(Of CardStatus, String)
    Dim num As Int16
    Dim SubType As Byte
    Dim TotalChannel As Int16
    Dim PRO_Controllers As Boolean
    Dim ScaleXL As Boolean

    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim strMsg As String = IIf(m_objConfigurator.CardExist(CARD_KIND.SCALE_CARD), Nothing, "LangKey_ScaleCardIsNotInstalled")
        Return strMsg
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Resetting ScaleXL here means the listed PRO models below leave it False.
        ScaleXL = False
        Select Case m_intMemoryVersion
            Case 1 To 14
                ' Older layouts lack Weight (a Single) and scaleStatus (a Byte), so each channel
                ' record is the full structure size minus those two fields.
                m_intTotalTableDataSize = m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD) * (sizeof(m_structScaleTest) - sizeof(m_structScaleTest.Weight) - sizeof(m_structScaleTest.scaleStatus))
            Case 15 To 22
                m_intTotalTableDataSize = m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD) * sizeof(m_structScaleTest)
            Case Else
                Select Case m_enumPlatinumType
                    ' The listed models count as PRO controllers without ScaleXL. Any other model
                    ' counts as both from memory version 26 on, and as neither below that.
                    Case ControllerType.ePlatinumPRO4, ControllerType.ePlatinumPRO8, ControllerType.ePlatinumPRO12, ControllerType.ePlatinumPROL8, ControllerType.ePlatinumPROL12, ControllerType.ePlatinumPROL4, ControllerType.ePlatinumPROLM2, ControllerType.ePlatinumPROLM6
                        PRO_Controllers = True
                    Case Else
                        If m_intMemoryVersion >= 26 Then
                            ScaleXL = True
                            PRO_Controllers = True
                        Else
                            ScaleXL = False
                            PRO_Controllers = False
                        End If
                End Select

                m_intTotalTableDataSize = 0
                m_intRecordSize = sizeof(m_structScaleTest)
                If PRO_Controllers Then
                    TotalChannel = 0
                    ' num is the last zero-based card index; with no scale cards it is -1, the
                    ' loop is skipped, and the size and TotalChannel stay 0.
                    num = m_objConfigurator.TotalCards(CARD_KIND.SCALE_CARD) - 1
                    If num >= 0 Then
                        For i As Byte = 0 To num

                            SubType = m_objConfigurator.CardSubType(CARD_KIND.SCALE_CARD, i)
                            ' Example: one SL1_SC_IO card plus one SL1_SC_8_IO card, with record
                            ' size R and C scale-card channels, gives R*C + 2*R bytes and
                            ' TotalChannel 6 + 2 = 8. Other subtypes add nothing.
                            If SubType = CARD_SUB_TYPE_SL1_SC_IO Then
                                m_intTotalTableDataSize = m_intTotalTableDataSize + m_intRecordSize * m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD)
                                TotalChannel = TotalChannel + 6
                            ElseIf SubType = CARD_SUB_TYPE_SL1_SC_16_IO Or SubType = CARD_SUB_TYPE_SL1_SC_8_IO Then
                                m_intTotalTableDataSize = m_intTotalTableDataSize + m_intRecordSize * 2
                                TotalChannel = TotalChannel + 2
                            End If

                        Next
                    End If
                Else
                    m_intTotalTableDataSize = m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD) * sizeof(m_structScaleTest)
                    TotalChannel = m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD)
                End If
        End Select

        ' Each dictionary is cleared before filling, so repeated initialization does not hit a
        ' duplicate-key error from Add.
        If Table_Version = 1 Then
            m_liststrCardStatus.Clear()
            m_liststrCardStatus.Add(CardStatus.CardError, "LangKey_Error")
            m_liststrCardStatus.Add(CardStatus.CardOK, "LangKey_OK")
        Else
            m_liststrCardStatusFromController.Clear()
            m_liststrCardStatusFromController.Add(CardStatus.CardError, LANG_KEY_NA)
            m_liststrCardStatusFromController.Add(CardStatus.CardOK, "LangKey_OK")
        End If

    End Sub

    ''' <summary>
    ''' Registers one secondary entry per grid row for the weight field: three decimals when the
    ''' device's group display name contains "Scale", whole numbers otherwise. Any exception, such
    ''' as a row index past the received records, is logged and returned as False.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            CleanSecondaryMDTTable()

            For intRowIndex As Integer = 0 To m_intTableTotalRows - 1

                If m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjScalesTestData(intRowIndex).DeviceID).Contains("Scale") Then
                    AddRowToSecondaryMDTTable(intRowIndex, intRowIndex,,,,, "scale_test_weight", "N3")
                Else
                    AddRowToSecondaryMDTTable(intRowIndex, intRowIndex,,,,, "scale_test_weight", "N0")
                End If
            Next
            Return True
        Catch ex As Exception
            WriteErrorToFile("LevelsOfVentilation", "PrepareSecondaryMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Table_Version 1 and 2 have fixed readers; every other value uses the version 3 reader.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        If Table_Version = 1 Then
            CopyDataForReceiveVer1()
        ElseIf Table_Version = 2 Then
            CopyDataForReceiveVer2()
        Else
            CopyDataForReceiveVer3()
        End If

    End Sub
    ''' <summary>
    ''' Short layout with no Weight or status bytes, so those fields stay 0 in each record.
    ''' Exceptions are swallowed, leaving whatever records were read before the error.
    ''' </summary>
    Protected Sub CopyDataForReceiveVer1()

        Dim intBufferIndex As Integer = 1
        Try
            m_listObjScalesTestData.Clear()

            For i As Integer = 0 To m_objConfigurator.TotalScalesChannels - 1

                m_structScaleTest = New structScaleTest

                ' This read order defines the expected byte layout and must match the size counted
                ' in InitializeTable.
                ElementConverterA(conv_buf, m_structScaleTest.DeviceID, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.A_to_D_Read, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.Channel, DataDirection.DATA_RECEIVED, intBufferIndex)
                m_listObjScalesTestData.Add(m_structScaleTest)

            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same loop over TotalScalesChannels as version 1, but each record also carries Weight after
    ''' DeviceID and the status byte last; exceptions are swallowed.
    ''' </summary>
    Protected Sub CopyDataForReceiveVer2()

        Dim intBufferIndex As Integer = 1
        Try
            m_listObjScalesTestData.Clear()

            For i As Integer = 0 To m_objConfigurator.TotalScalesChannels - 1

                m_structScaleTest = New structScaleTest

                ElementConverterA(conv_buf, m_structScaleTest.DeviceID, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.Weight, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.A_to_D_Read, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.Channel, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.scaleStatus, DataDirection.DATA_RECEIVED, intBufferIndex)

                m_listObjScalesTestData.Add(m_structScaleTest)

            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same record layout as version 2, but the record count is the scale-card channel total and
    ''' exceptions are logged.
    ''' </summary>
    Protected Sub CopyDataForReceiveVer3()

        Dim intBufferIndex As Integer = 1
        Try
            m_listObjScalesTestData.Clear()

            For i As Integer = 0 To m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD) - 1

                m_structScaleTest = New structScaleTest

                ElementConverterA(conv_buf, m_structScaleTest.DeviceID, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.Weight, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.A_to_D_Read, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.Channel, DataDirection.DATA_RECEIVED, intBufferIndex)
                ElementConverterA(conv_buf, m_structScaleTest.scaleStatus, DataDirection.DATA_RECEIVED, intBufferIndex)

                m_listObjScalesTestData.Add(m_structScaleTest)

            Next
        Catch ex As Exception
            WriteErrorToFile("ScaleTest", "CopyDataForReceiveVer3", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Versions 1 and 2 give channels+1 columns with 2 or 3 rows. Later versions give PRO
    ''' controllers one row per scale channel, with 3 columns, or channels+1 columns when ScaleXL is
    ''' set. Other controllers get 4 rows and the TotalChannel count from InitializeTable as
    ''' columns.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        Select Case Table_Version
            Case 1
                m_intTableTotalRows = 2
                m_intTableTotalColumns = m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD) + 1
            Case 2
                m_intTableTotalRows = 3
                m_intTableTotalColumns = m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD) + 1
            Case Else

                If PRO_Controllers Then
                    If Not ScaleXL Then
                        m_intTableTotalRows = m_objConfigurator.TotalScalesChannels
                        m_intTableTotalColumns = 3
                    Else
                        m_intTableTotalRows = m_objConfigurator.TotalScalesChannels
                        m_intTableTotalColumns = m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE_CARD) + 1
                    End If
                Else
                    m_intTableTotalRows = 3 + 1
                    m_intTableTotalColumns = TotalChannel
                End If

        End Select


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)

        Dim strType As String
        Dim CardAttribute As CardAttribute
        Try

            ' Each row reads m_listObjScalesTestData at the same index, so a row beyond the
            ' received records raises an exception that the empty Catch absorbs, ending the fill
            ' at that row.
            For intRowIndex As Integer = 0 To m_intTableTotalRows - 1


                ' Unconnected channels show the none label with 0 weight and 0 A/D instead of a
                ' device lookup.
                If m_listObjScalesTestData(intRowIndex).DeviceID <> NOT_CONNECTED_IO Then

                    ' The type text is the group display name, a space, then the device number.
                    strType = m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjScalesTestData(intRowIndex).DeviceID) & " " &
                                       m_objDevicesGroupsManager.DeviceNumber(m_listObjScalesTestData(intRowIndex).DeviceID).ToString
                    dg_table.AddData(m_listObjScalesTestData(intRowIndex).Weight, intRowIndex, ColumnNames.Weight)
                    dg_table.AddData(m_listObjScalesTestData(intRowIndex).A_to_D_Read, intRowIndex, ColumnNames.A_to_D)
                Else
                    strType = LANG_KEY_NONE
                    dg_table.AddData(0, intRowIndex, ColumnNames.Weight)
                    dg_table.AddData(0, intRowIndex, ColumnNames.A_to_D)
                End If

                dg_table.AddData(strType, intRowIndex, ColumnNames.Type)

                If Table_Version = 1 Then

                    ' Channel is stored 0-based, so 1 is added for the 1-based lookup. The card's
                    ' error attribute, cast to CardStatus, is the dictionary key, so any value
                    ' other than CardError or CardOK raises KeyNotFoundException.
                    CardAttribute = m_objConfigurator.GetCardAttributeByChannel(CARD_KIND.SCALE_CARD, m_listObjScalesTestData(intRowIndex).Channel + 1)
                    dg_table.AddData(m_liststrCardStatus(CType(CardAttribute.CardError, CardStatus)), intRowIndex, ColumnNames.Status)
                Else
                    ' Later versions map the status byte sent by the controller through the second
                    ' dictionary, where an error shows as the N/A key.
                    dg_table.AddData(m_liststrCardStatusFromController(CType(m_listObjScalesTestData(intRowIndex).ScaleStatus, CardStatus)), intRowIndex, ColumnNames.Status)
                End If

            Next

        Catch ex As Exception


        End Try

    End Sub


End Class
