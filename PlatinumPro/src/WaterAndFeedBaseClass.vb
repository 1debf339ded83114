' Moves a 50-row water, feed and auger or silo schedule between the controller buffer and row
' layouts, with columns chosen by m_objProgramSetup.FeedByQuantity. InitializeTable sizes each
' record as six Shorts plus one Single feed target per silo. Depending on the mode, it also
' inserts either a TO_TIME and a Silo column or an Auger column into the parallel group lists
' before the column templates are built. CopyDataForReceive decodes each record, silo targets
' first and then the six Shorts, into m_listRowsData. CopyDataForTransmit writes the same layout
' back and passes every field to a converter in either mode.
Imports DalnoMex

Public Class WaterAndFeedBaseClass
    Inherits WaterFeedLightBaseClass

#Region "Structures"

    ''' <summary>
    ''' After the silo targets, these six fields appear in this order in every record, in both
    ''' directions.
    ''' </summary>
    Structure structWaterFeedAugerSiloTable
        Dim Day As Short
        Dim StartTime As Short
        Dim EndTime As Short
        Dim WaterDeviceInfo As Short
        Dim FeedDeviceInfo As Short
        Dim AugerDeviceInfo As Short
    End Structure
    Private m_listIntFeedTarget As List(Of Single)
    Private m_structWaterFeed As structWaterFeedAugerSiloTable
    ''' <summary>
    ''' Len of a Single is 4, so each silo adds four bytes to a record.
    ''' </summary>
    Private m_IntFeedTarget As Single
    Private m_intTotalSilo As Short
#End Region

    ''' <summary>
    ''' Returns an empty string as soon as any of the three groups has a connected device. It
    ''' returns the message key only when none of them does.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim arrDevicesGroups() As String = {"Water", "Feed", "Auger"}

        For intIndex As Integer = 0 To 2
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(arrDevicesGroups(intIndex), TypeOfIO.IO) Then
                Return String.Empty
            End If
        Next

        Return "LangKey_WaterOrFeedNotDefineMsg"
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_intTotalSilo = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.IN_OUT)
        ' For example, with 3 silos a record is the structure size plus 12 bytes, and the table
        ' holds 50 of them.
        m_intRecordSize = Utilities.sizeof(m_structWaterFeed) + Len(m_IntFeedTarget) * m_intTotalSilo
        m_intTotalTableDataSize = m_intRecordSize * 50L
        If m_objProgramSetup.FeedByQuantity <> 0 Then
            ' Index 2 places TO_TIME right after DAY (0) and FROM_TIME (1). CopyDataForTransmit
            ' later reads TO_TIME at this same index.
            m_intEndTimeColumn = 2
            ' The four group lists run in parallel, so each insert is repeated at the same index
            ' in all of them.
            m_listStrTableDevicesGroup.Insert(m_intEndTimeColumn, "TO_TIME")
            m_listenumTableDevicesGroup.Insert(m_intEndTimeColumn, COLUMN_TYPE.TO_TIME)
            m_listenumTableGroupsTypeOfIO.Insert(m_intEndTimeColumn, TypeOfIO.NONE)
            m_listenumTableGroupsCardsKind.Insert(m_intEndTimeColumn, CARD_KIND.NONE)
            ' m_intIndex is borrowed here as an insert position; the copy methods reset it to 1.
            ' If "Feed" is absent, IndexOf gives -1 and the insert lands at 0.
            m_intIndex = m_listStrTableDevicesGroup.IndexOf("Feed") + 1
            m_listStrTableDevicesGroup.Insert(m_intIndex, "Silo")
            m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.SILO)
            m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.IN_OUT)
            m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.ANALOG_INPUT)
        Else
            m_intIndex = m_listStrTableDevicesGroup.IndexOf("Feed") + 1
            m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
            m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.AUGER)
            m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.IO)
            m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.RELAY)
        End If
        m_intTableTotalRows = 50
        ' Called after the inserts, so the templates are built from the final group lists.
        CreateColumnsTemplates()

    End Sub

    Protected Overrides Sub CopyDataForReceive()
        m_intIndex = 1
        For intRowIndex As Integer = 0 To 49
            m_structRowLayout = New RowLayout(m_listColumnTemplate)
            m_listDevicesValues = New List(Of Single)
            Try

                ' Targets are read for every silo whatever the mode, so the following fields start
                ' at the same position in both modes.
                For intSilo As Integer = 1 To m_intTotalSilo
                    Utilities.ElementConverterA(conv_buf, m_IntFeedTarget, DataDirection.FromReceivedBufferToVariable, m_intIndex)
                    m_listDevicesValues.Add(WeightToView(m_IntFeedTarget, False))
                Next

                Utilities.ElementConverterA(conv_buf, m_structWaterFeed.Day, DataDirection.FromReceivedBufferToVariable, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structWaterFeed.StartTime, DataDirection.FromReceivedBufferToVariable, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structWaterFeed.EndTime, DataDirection.FromReceivedBufferToVariable, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structWaterFeed.WaterDeviceInfo, DataDirection.FromReceivedBufferToVariable, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structWaterFeed.FeedDeviceInfo, DataDirection.FromReceivedBufferToVariable, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structWaterFeed.AugerDeviceInfo, DataDirection.FromReceivedBufferToVariable, m_intIndex)

                m_structRowLayout.AddColumn(COLUMN_TYPE.DAY, m_structWaterFeed.Day)
                m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, Utilities.FromNumToTime(m_structWaterFeed.StartTime))
                ' TO_TIME, AUGER and SILO are added only in the mode whose column InitializeTable
                ' inserted.
                If m_objProgramSetup.FeedByQuantity = 1 Then
                    m_structRowLayout.AddColumn(COLUMN_TYPE.TO_TIME, Utilities.FromNumToTime(m_structWaterFeed.EndTime))
                End If
                m_structRowLayout.AddColumn(COLUMN_TYPE.WATER, m_structWaterFeed.WaterDeviceInfo)
                m_structRowLayout.AddColumn(COLUMN_TYPE.FEED, m_structWaterFeed.FeedDeviceInfo)
                If m_objProgramSetup.FeedByQuantity = 0 Then
                    m_structRowLayout.AddColumn(COLUMN_TYPE.AUGER, m_structWaterFeed.AugerDeviceInfo)
                End If
                If m_objProgramSetup.FeedByQuantity = 1 Then
                    m_structRowLayout.AddColumn(COLUMN_TYPE.SILO, m_listDevicesValues)
                End If
                ' Add is the last step in the Try, so a failing record is logged and its row is
                ' not stored.
                m_listRowsData.Add(intRowIndex, m_structRowLayout)
            Catch ex As Exception
                Utilities.WriteErrorToFile("WaterFeedLightBaseClass", "CopyDataForReceive", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try

        Next

    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        m_intIndex = 1
        For intRowIndex As Integer = 0 To 49
            m_structRowLayout = m_listRowsData.Item(intRowIndex)
            ' Fetched in both modes but read only in the quantity branch of the silo loop.
            m_listDevicesValues = m_structRowLayout.GetDeviceGroupData(COLUMN_TYPE.SILO)
            m_structWaterFeed.Day = m_structRowLayout.GetColumsData("DAY", 0)
            m_structWaterFeed.StartTime = Utilities.FromTimeToNum(m_structRowLayout.GetColumsData("FROM_TIME", 1))
            If m_objProgramSetup.FeedByQuantity = 1 Then
                ' In other modes EndTime is not refreshed from the row, and its current value goes
                ' to ElementConverterB.
                m_structWaterFeed.EndTime = Utilities.FromTimeToNum(m_structRowLayout.GetColumsData("TO_TIME", m_intEndTimeColumn))
            End If
            m_structWaterFeed.WaterDeviceInfo = m_structRowLayout.GetDeviceGroupData(COLUMN_TYPE.WATER)
            m_structWaterFeed.FeedDeviceInfo = m_structRowLayout.GetDeviceGroupData(COLUMN_TYPE.FEED)

            If m_objProgramSetup.FeedByQuantity = 0 Then
                m_structWaterFeed.AugerDeviceInfo = m_structRowLayout.GetDeviceGroupData(COLUMN_TYPE.AUGER)
            End If

            ' Silo targets come first, as on receive. In quantity mode, list entry intSilo
            ' (0-based here) goes through WeightToTransmit. Otherwise a 0 target goes to
            ' ElementConverterB.
            For intSilo As Integer = 0 To m_intTotalSilo - 1
                m_IntFeedTarget = 0
                If m_objProgramSetup.FeedByQuantity = 1 Then
                    m_IntFeedTarget = WeightToTransmit(m_listDevicesValues(intSilo))
                    Utilities.ElementConverterA(conv_buf, m_IntFeedTarget, DataDirection.FromVariableToSendBuffer, m_intIndex)
                Else
                    Utilities.ElementConverterB(m_IntFeedTarget, m_intIndex)
                End If
            Next

            Utilities.ElementConverterA(conv_buf, m_structWaterFeed.Day, DataDirection.FromVariableToSendBuffer, m_intIndex)
            Utilities.ElementConverterA(conv_buf, m_structWaterFeed.StartTime, DataDirection.FromVariableToSendBuffer, m_intIndex)
            If m_objProgramSetup.FeedByQuantity = 1 Then
                Utilities.ElementConverterA(conv_buf, m_structWaterFeed.EndTime, DataDirection.FromVariableToSendBuffer, m_intIndex)
            Else
                Utilities.ElementConverterB(m_structWaterFeed.EndTime, m_intIndex)
            End If
            Utilities.ElementConverterA(conv_buf, m_structWaterFeed.WaterDeviceInfo, DataDirection.FromVariableToSendBuffer, m_intIndex)
            Utilities.ElementConverterA(conv_buf, m_structWaterFeed.FeedDeviceInfo, DataDirection.FromVariableToSendBuffer, m_intIndex)

            ' In quantity mode AugerDeviceInfo is not read from the row and is handed to
            ' ElementConverterB instead.
            If m_objProgramSetup.FeedByQuantity = 0 Then
                Utilities.ElementConverterA(conv_buf, m_structWaterFeed.AugerDeviceInfo, DataDirection.FromVariableToSendBuffer, m_intIndex)
            Else
                Utilities.ElementConverterB(m_structWaterFeed.AugerDeviceInfo, m_intIndex)
            End If


        Next
    End Sub

End Class
