' Moves a 50-row light schedule between the controller's byte buffer and row layouts. Each record
' holds a day, a start time, a light device word and one byte per light dimmer. InitializeTable
' sizes records from the dimmer group count, so it must run before either copy method, since both
' use that count. CopyDataForReceive decodes the buffer into m_listRowsData, and
' CopyDataForTransmit encodes those rows back in the same field order. Both methods walk the
' buffer through the shared position m_intIndex.
Imports DalnoMex

Public Class LightForFeedDays
    Inherits WaterFeedLightBaseClass

#Region "Private Members"


    Private m_listIntIntencity As List(Of Byte)

    Private m_structLight As structLightTable
    ''' <summary>
    ''' Scratch value for one dimmer. Len of a Byte is 1, so each dimmer adds one byte to a record.
    ''' </summary>
    Private m_IntDimmerValue As Byte
    Private m_intTotalDimmers As Short

#End Region

    ''' <summary>
    ''' Fixed part of a record, read and written in this field order and followed by the dimmer
    ''' bytes.
    ''' </summary>
    Structure structLightTable
        Dim Day As Short
        Dim StartTime As Short
        Dim LightDeviceInfo As Short
    End Structure

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalDimmers = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.IO)
        ' For example, with 4 dimmers a record is the structure size plus 4 bytes, and the table
        ' holds 50 such records.
        m_intRecordSize = Utilities.sizeof(m_structLight) + Len(m_IntDimmerValue) * m_intTotalDimmers

        ' The 50L literal makes the multiplication Long.
        m_intTotalTableDataSize = m_intRecordSize * 50L
        m_intTableTotalRows = 50
        CreateColumnsTemplates()
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        ' Starts at 1 and is not reset between rows, so the 50 records are read back to back.
        m_intIndex = 1
        For intRowIndex As Integer = 0 To 49
            m_structRowLayout = New RowLayout(m_listColumnTemplate)
            ' A new dictionary per row, so the keys 1..N can never collide.
            m_listDevicesValues = New Dictionary(Of Short, Byte)
            Try
                Utilities.ElementConverterA(conv_buf, m_structLight.Day, DataDirection.FromReceivedBufferToVariable, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structLight.StartTime, DataDirection.FromReceivedBufferToVariable, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structLight.LightDeviceInfo, DataDirection.FromReceivedBufferToVariable, m_intIndex)

                ' Dimmer keys are 1-based, which matches the intIndex + 1 lookup in
                ' CopyDataForTransmit.
                For intIndex As Integer = 1 To m_intTotalDimmers
                    Utilities.ElementConverterA(conv_buf, m_IntDimmerValue, DataDirection.FromReceivedBufferToVariable, m_intIndex)
                    m_listDevicesValues.Add(intIndex, m_IntDimmerValue)
                Next

                m_structRowLayout.AddColumn(COLUMN_TYPE.DAY, m_structLight.Day)
                m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, Utilities.FromNumToTime(m_structLight.StartTime))
                m_structRowLayout.AddColumn(COLUMN_TYPE.LIGHT, m_structLight.LightDeviceInfo)
                m_structRowLayout.AddColumn(COLUMN_TYPE.LIGHT_DIMMER, m_listDevicesValues)
                ' Add is the last step in the Try, so a failing record is logged and its row is
                ' not stored.
                m_listRowsData.Add(intRowIndex, m_structRowLayout)

            Catch ex As Exception
                Utilities.WriteErrorToFile("LightForFeedDays", "CopyDataForReceive", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try

        Next
    End Sub

    Protected Overrides Sub CopyDataForTransmit()

        m_intIndex = 1
        For intRowIndex As Integer = 0 To 49
            ' Rows are fetched by the keys 0..49 that CopyDataForReceive used.
            m_structRowLayout = m_listRowsData.Item(intRowIndex)
            m_structLight.Day = m_structRowLayout.GetColumsData("DAY", 0)
            ' FromTimeToNum reverses the FromNumToTime conversion done on receive.
            m_structLight.StartTime = Utilities.FromTimeToNum(m_structRowLayout.GetColumsData("FROM_TIME", 1))
            m_structLight.LightDeviceInfo = m_structRowLayout.GetDeviceGroupData(COLUMN_TYPE.LIGHT)
            m_listDevicesValues = m_structRowLayout.GetDeviceGroupData(COLUMN_TYPE.LIGHT_DIMMER)

            Utilities.ElementConverterA(conv_buf, m_structLight.Day, DataDirection.FromVariableToSendBuffer, m_intIndex)
            Utilities.ElementConverterA(conv_buf, m_structLight.StartTime, DataDirection.FromVariableToSendBuffer, m_intIndex)
            Utilities.ElementConverterA(conv_buf, m_structLight.LightDeviceInfo, DataDirection.FromVariableToSendBuffer, m_intIndex)


            ' Writes exactly m_intTotalDimmers bytes, so the record keeps the size set in
            ' InitializeTable. A missing list or key sends 0.
            For intIndex As Integer = 0 To m_intTotalDimmers - 1
                m_IntDimmerValue = 0
                If m_listDevicesValues IsNot Nothing AndAlso m_listDevicesValues.containskey(intIndex + 1) Then
                    m_IntDimmerValue = m_listDevicesValues(intIndex + 1)
                End If

                Utilities.ElementConverterA(conv_buf, m_IntDimmerValue, DataDirection.FromVariableToSendBuffer, m_intIndex)
            Next

        Next
    End Sub

End Class 'LightForFeedDays
