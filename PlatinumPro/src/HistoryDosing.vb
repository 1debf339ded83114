' Reads blocks of dosing-pump history records for command 331, queues them, and writes them as
' rows to a local DataTable that the grid shows. InitializeTable must run first: it fixes the pump
' count from the "PumpCycle" device group, sizes one record from it and creates the history table.
' CopyData then parses every record in a block into the queue, AddReceivedRecordToDB takes one
' record off the queue per call and turns its per-pump fields into columns suffixed by pump
' number, and ConvertDataFromStructureToDataTable copies the rows to the grid.
Imports DalnoMex
Imports SolnoLio
Public Class HistoryDosing
    Inherits cPlatinumProHistoryTable

    ' An additive's name is the language key that HK_DosingPump shows for its number.
    Private Function AdditiveName(ByVal AdditiveID As Object) As String
        Return "AdditiveName" & CStr(AdditiveID)
    End Function

    ''' <summary>
    ''' Set only in InitializeTable; every per-pump loop and array length depends on it, so the
    ''' other methods need that call first.
    ''' </summary>
    Private TOTAL_DOSING_PUMP As Integer
    Private m_intMaxTableTotalColumns As Integer = 0

    Sub New()
        _ShowColumnsHeader = True
        m_strTableName = "Dosing"
        select_last_row = True
        m_intTableCommandID = 331
        ' Column names are suffixed 1 to 4; AddReceivedRecordToDB builds the same names from the
        ' pump number plus one.
        m_strListDBTableColumnsNames.AddRange(New String() {"Additive_ID_1", "TotalWorking_1", "WaterVolume_1", "DosingVolume_1",
                                               "Additive_ID_2", "TotalWorking_2", "WaterVolume_2", "DosingVolume_2",
                                               "Additive_ID_3", "TotalWorking_3", "WaterVolume_3", "DosingVolume_3",
                                               "Additive_ID_4", "TotalWorking_4", "WaterVolume_4", "DosingVolume_4"})
    End Sub
    Private Structure DosingHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        Public Dosing_Additive_ID() As Short
        Public TotalWorking() As UInteger
        Public PastTotalWorking() As UInteger
        Public WaterVolume() As Single
        Public DosingVolume() As Single
        Public currentPercent() As Single
        Public DummyValue() As Short
        Public TimeAndDat() As Integer
        ''' <summary>
        ''' ReDim takes an upper bound, so New(N) gives N + 1 elements; callers pass
        ''' TOTAL_DOSING_PUMP - 1, e.g. 3 for four pumps, giving indices 0 to 3.
        ''' </summary>
        Sub New(ByVal NofDosingPump As Integer)
            ReDim Dosing_Additive_ID(NofDosingPump)
            ReDim TotalWorking(NofDosingPump)
            ReDim PastTotalWorking(NofDosingPump)
            ReDim WaterVolume(NofDosingPump)
            ReDim DosingVolume(NofDosingPump)
            ReDim currentPercent(NofDosingPump)
            ReDim DummyValue(NofDosingPump)
            ReDim TimeAndDat(NofDosingPump)
        End Sub

    End Structure
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Read after the base initialization and before the sizing record below, whose array
        ' lengths come from it.
        TOTAL_DOSING_PUMP = m_objDevicesGroupsManager.MaxDevicesInGroup("PumpCycle")

        m_objHistoryRecord = New DosingHistoryRecordData(TOTAL_DOSING_PUMP - 1)
        ' The record is built here only to measure its size and is then disposed.
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        m_intRecordSize = struct_size
        Utilities.DisposeObject(m_objHistoryRecord)
        CreateHistoryDBTable()

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim index As Integer = 1
        ' Each record is a GrowthDay and RecordIndex followed by eight fields per pump, pump by
        ' pump rather than field by field; a fresh record with new arrays is built for each one so
        ' queued records do not share arrays.
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New DosingHistoryRecordData(TOTAL_DOSING_PUMP - 1)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)
            For u As Integer = 0 To TOTAL_DOSING_PUMP - 1
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Dosing_Additive_ID(u), data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.TotalWorking(u), data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.PastTotalWorking(u), data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.WaterVolume(u), data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.DosingVolume(u), data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.currentPercent(u), data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.DummyValue(u), data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.TimeAndDat(u), data_direction, index)
            Next u
            ' After the loop this holds the RecordIndex of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Utilities.DisposeObject(m_objHistoryRecord)
        Next
        ' Stores the buffer position reached after the last record.
        m_intHistoryIndex = index
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' Nothing to prepare here; it reports success at once.
        Return True
    End Function
    Protected Overrides Sub AddReceivedRecordToDB()
        ' Each call moves one queued record into one new row.
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' The record index is also kept in m_intListAddedIndexes, passed through Val.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        For i As Integer = 0 To TOTAL_DOSING_PUMP - 1

            ' Only the additive name, total working time, water volume and dosing volume of each
            ' pump reach the row; the other parsed fields stay in the record. The additive ID
            ' becomes a language key, e.g. 2 gives "AdditiveName2".
            m_objTableRecordToAdd("Additive_ID_" & (i + 1).ToString) = AdditiveName(m_objQueueRecord.Dosing_Additive_ID(i))
            m_objTableRecordToAdd("TotalWorking_" & (i + 1).ToString) = FromNumToTimesecNew(m_objQueueRecord.TotalWorking(i))
            m_objTableRecordToAdd("WaterVolume_" & (i + 1).ToString) = WaterToView(m_objQueueRecord.WaterVolume(i))
            m_objTableRecordToAdd("DosingVolume_" & (i + 1).ToString) = WaterToView(m_objQueueRecord.DosingVolume(i))
        Next
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' RecordIndex is removed from a copy so the grid does not show it while m_dtObjTableDB
        ' keeps it.
        Dim local_dbTable As DataTable = m_dtObjTableDB.Copy
        If local_dbTable.Columns.Contains("RecordIndex") Then local_dbTable.Columns.Remove("RecordIndex")
        dg_table.CopyOverRows(local_dbTable)
    End Sub
End Class
