' Keeps the controller's power-consumption history in a local table. The constructor sets the
' record layout, the column names and the table command. CopyData then unpacks one received block
' from conv_buf into records and queues them. AddReceivedRecordToDB takes one queued record per
' call and writes it as a DataTable row, so it relies on CopyData having filled the queue first.
Imports DalnoMex
Imports DevicesGroupsManager

Public Class HistoryPowerConsumptionVer27
    Inherits cPlatinumProHistoryTable


    Public Sub New()
        ''======== Power consumption =============
        _ShowColumnsHeader = True
        m_objHistoryRecord = New PowerConsumptionRecordData
        struct_size = sizeof(Me.m_objHistoryRecord)
        m_strTableName = "Power Consumption"
        ' These are the columns after GrowthDay and RecordIndex, in the order CopyData reads them.
        ' The "ToalPerDay" spelling must match the row keys in AddReceivedRecordToDB.
        m_strListDBTableColumnsNames.AddRange({"Heaters", "Fans", "Lights", "Others", "ToalPerDay", "ChangeRate"})
        ''================================================================
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 321
        DisposeObject(m_objHistoryRecord)

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String
        ' Without a current-sense relay card the menu is blocked, and a language key gives the
        ' reason. An empty string lets the menu be shown.
        If m_objConfigurator.TotalCurrentSenseRelaysCard = 0 Then
            Return "PP_CurrentSenseCardNoIstalled"
        Else
            Return String.Empty
        End If
    End Function


    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim buff_index As Integer = 1
        ' buff_index carries over from one record to the next, so each record starts where the
        ' previous one ended. The read order and field types must match the incoming bytes, or
        ' every later field is misaligned.
        For i As Integer = 0 To Me.m_intNofRecordsInBlock - 1
            Me.m_objHistoryRecord = New PowerConsumptionRecordData
            ElementConverterA(conv_buf, Me.m_objHistoryRecord.GrowthDay, data_direction, buff_index)
            ElementConverterA(conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, buff_index)
            ElementConverterA(conv_buf, Me.m_objHistoryRecord.Heaters, data_direction, buff_index)
            ElementConverterA(conv_buf, Me.m_objHistoryRecord.Fans, data_direction, buff_index)
            ElementConverterA(conv_buf, Me.m_objHistoryRecord.Lights, data_direction, buff_index)
            ElementConverterA(conv_buf, Me.m_objHistoryRecord.Others, data_direction, buff_index)
            ElementConverterA(conv_buf, Me.m_objHistoryRecord.ToalPerDay, data_direction, buff_index)
            ElementConverterA(conv_buf, Me.m_objHistoryRecord.ChangeRate, data_direction, buff_index)
            ' After the loop this holds the RecordIndex of the last record in the block.
            Me.m_intCurrentPCIndex = Me.m_objHistoryRecord.RecordIndex
            Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)
            DisposeObject(Me.m_objHistoryRecord)
        Next
        ' Stores the buffer position just past the last record read.
        Me.m_intHistoryIndex = buff_index

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        Try
            ' If the queue is empty, Dequeue throws, the Catch logs it and no row is added.
            m_objQueueRecord = m_objRecordsQueue.Dequeue
            m_objTableRecordToAdd = m_dtObjTableDB.NewRow
            m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
            m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
            ' The index is listed before the power columns are set, so it stays listed even if a
            ' later assignment throws.
            m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
            ' Truncate drops the fraction toward zero. For example, 12.9 becomes 12 and -3.7
            ' becomes -3.
            m_objTableRecordToAdd("Heaters") = Math.Truncate(m_objQueueRecord.Heaters)
            m_objTableRecordToAdd("Fans") = Math.Truncate(m_objQueueRecord.Fans)
            m_objTableRecordToAdd("Lights") = Math.Truncate(m_objQueueRecord.Lights)
            m_objTableRecordToAdd("Others") = Math.Truncate(m_objQueueRecord.Others)
            m_objTableRecordToAdd("ToalPerDay") = Math.Truncate(m_objQueueRecord.ToalPerDay)
            ' A ChangeRate of -1 is shown as the not-available text instead of a number.
            m_objTableRecordToAdd("ChangeRate") = IIf(m_objQueueRecord.ChangeRate = -1, LANG_KEY_NA, m_objQueueRecord.ChangeRate)
            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Catch ex As Exception
            WriteErrorToFile("HistoryFeed", "AddReceivedRecordToDB", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        If m_dtObjTableDB.Columns.Contains("RecordIndex") = True Then
            ' RecordIndex is not counted as a displayed column. For example, 8 table columns give
            ' 7.
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1
        Else
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
        End If
    End Sub

    ''' <summary>
    ''' The field order and types define the record layout that CopyData reads, so keep them in step
    ''' with it.
    ''' </summary>
    Private Structure PowerConsumptionRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As UShort
        Dim Heaters As Single
        Dim Fans As Single
        Dim Lights As Single
        Dim Others As Single
        Dim ToalPerDay As Single
        Dim ChangeRate As Short
    End Structure


End Class
