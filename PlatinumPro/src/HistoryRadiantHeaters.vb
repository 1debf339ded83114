' Keeps the radiant heater history table, with one Low and one High value per heater in each
' record. InitializeTable must run first: it sets the heater count, the record size and the
' Low_n/High_n column pairs that every other method indexes by. CopyData decodes a received block
' into records and queues them. AddReceivedRecordToDB takes one queued record per call and adds it
' as a table row. ConvertDataFromStructureToDataTable shows a copy of the table after dropping
' column pairs.
Imports DalnoMex
Imports SolnoLio
Imports System.Data
Imports System.Collections.Generic
Public Class HistoryRadiantHeaters
  Inherits cPlatinumProHistoryTable
  Private TOTAL_RADIANT_HEATERS As Int32
  Private m_lstLowHeatersNotEmpty As List(Of Integer)
  Private m_lstHighHeatersNotEmpty As List(Of Integer)
  Private m_intMaxTableTotalColumns As Integer = 0
  Public Sub New()
    _ShowColumnsHeader = True
    m_strTableName = "Radiant Heaters"
    select_last_row = True
    m_intTableCommandID = 71
  End Sub

  Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    ' The count of "RadiantLow" outputs also sizes the High values, so both arrays always have the
    ' same length.
    TOTAL_RADIANT_HEATERS = m_objDevicesGroupsManager.MaxDevicesInGroup("RadiantLow", TypeOfIO.DO)
    ' The constructor takes an upper bound, so count - 1 gives arrays of exactly count elements.
    ' For example, 4 heaters gives ReDim Low(3), which is 4 elements.
    m_objHistoryRecord = New RadiantHeatersHistoryRecordData(TOTAL_RADIANT_HEATERS - 1)
    ' The temporary record exists only so that its size can be stored as the record size.
    struct_size = sizeof(m_objHistoryRecord)
    m_intRecordSize = struct_size
    DisposeObject(m_objHistoryRecord)
    ' Columns are added in interleaved 1-based pairs (Low_1, High_1, Low_2, ...), and
    ' RemoveUnusedColumns relies on this order when it drops pairs.
    For intHeaterIndex = 1 To TOTAL_RADIANT_HEATERS
      m_strListDBTableColumnsNames.Add("Low_" & intHeaterIndex)
      m_strListDBTableColumnsNames.Add("High_" & intHeaterIndex)
    Next
    CreateHistoryDBTable()
  End Sub
  Public Overrides Sub CopyData(data_direction As DataDirection)
    ' conv_buf holds the block from index 1 on, as the message assembly fills it.
    Dim index As Integer = 1
    ' Each record goes through the converter in a fixed order with the shared index: GrowthDay,
    ' RecordIndex, then Low and High for each heater in turn. Reordering these calls changes which
    ' field each value lands in.
    For j As Integer = 0 To m_intNofRecordsInBlock - 1
      ' A new record is built on every pass so that each queued copy of the structure gets its own
      ' Low and High arrays instead of sharing one pair.
      m_objHistoryRecord = New RadiantHeatersHistoryRecordData(TOTAL_RADIANT_HEATERS - 1)
      ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, index)
      ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)
      For intHeaterIndex = 0 To TOTAL_RADIANT_HEATERS - 1
        ElementConverterA(conv_buf, m_objHistoryRecord.Low(intHeaterIndex), data_direction, index)
        ElementConverterA(conv_buf, m_objHistoryRecord.high(intHeaterIndex), data_direction, index)
      Next
      ' Ends the block holding the RecordIndex of its last record.
      m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
      m_objRecordsQueue.Enqueue(m_objHistoryRecord)
      DisposeObject(m_objHistoryRecord)
    Next

    ' Stores the index as it stands after the last converted field of the block.
    m_intHistoryIndex = index
  End Sub
  Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
    Return AddHistoryDevicesRowsToMDT(TOTAL_RADIANT_HEATERS, "RadiantHeaters")
  End Function
  Protected Overrides Function AddHistoryDevicesRowsToMDT(numberOfDevices As Integer, historyDeviceName As String, Optional headerIndexes As List(Of Integer) = Nothing) As Boolean
    ' The first metadata rows whose FieldName contains both "Device" and "Low" (or "High") serve
    ' as templates that are cloned once per heater.
    Dim LowTemplate As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", "FieldName", "Device", "Low")).FirstOrDefault
    Dim HighTemplate As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", "FieldName", "Device", "High")).FirstOrDefault
    Dim fromCol As Integer = LowTemplate("FromCol")
    Dim j As Integer = 0
    For i = 1 To numberOfDevices
      Try
        ' add Low devices rows to table
        Dim strField = LowTemplate("FieldName")
        ' Header text is the second underscore part of FieldName with "Device" stripped. For
        ' example, "X_DeviceLow" gives "Low", so heater 3 gets the header "Low 3".
        Dim hdrName = strField.Split("_")(1).Replace("Device", "")
        Dim newLowRow = MetadataTable.NewRow
        newLowRow.ItemArray = LowTemplate.ItemArray.Clone
        newLowRow("FieldName") = strField & "_" & i
        newLowRow("HeaderText") = String.Format("{0} {1}", hdrName, i)
        newLowRow("MobileHeaderText") = String.Format("{0} {1}", hdrName, i)
        ' The Low row and the High row of a heater get the same FromCol/ToCol value, fromCol + j.
        newLowRow("FromCol") = fromCol + j
        newLowRow("ToCol") = fromCol + j
        newLowRow("GroupName") = String.Format("LangKey_Heater|| {0}", i.ToString)
        MetadataTable.Rows.InsertAt(newLowRow, fromCol + increase(j))
        ' add High devices rows to table
        strField = HighTemplate("FieldName")
        hdrName = strField.Split("_")(1).Replace("Device", "")
        Dim newHighRow = MetadataTable.NewRow
        newHighRow.ItemArray = HighTemplate.ItemArray.Clone
        newHighRow("FieldName") = strField & "_" & i
        newHighRow("HeaderText") = String.Format("{0} {1}", hdrName, i)
        newHighRow("MobileHeaderText") = String.Format("{0} {1}", hdrName, i)
        newHighRow("FromCol") = fromCol + j
        newHighRow("ToCol") = fromCol + j
        newHighRow("GroupName") = String.Format("LangKey_Heater|| {0}", i.ToString)
        MetadataTable.Rows.InsertAt(newHighRow, fromCol + increase(j))
      Catch ex As Exception
        WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
        Return False
      End Try
    Next

    ' The templates are removed only after every clone has been made from them.
    MetadataTable.Rows.Remove(LowTemplate)
    MetadataTable.Rows.Remove(HighTemplate)

    Return True
  End Function
  Protected Overrides Sub AddReceivedRecordToDB()

    ' Takes the oldest queued record, one per call.
    m_objQueueRecord = m_objRecordsQueue.Dequeue
    m_objTableRecordToAdd = m_dtObjTableDB.NewRow
    m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
    m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
    m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
    For i = 0 To TOTAL_RADIANT_HEATERS - 1
      ' Column names use heater number i + 1, which matches the 1-based names built in
      ' InitializeTable.
      m_objTableRecordToAdd("Low_" & (i + 1).ToString) = FromNumToTime(m_objQueueRecord.Low(i))
      m_objTableRecordToAdd("High_" & (i + 1).ToString) = FromNumToTime(m_objQueueRecord.high(i))
    Next
    m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
    DisposeObject(m_objQueueRecord)
    DisposeObject(m_objTableRecordToAdd)
  End Sub
  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
    ' Works on a copy, so removing columns never changes the stored table.
    Dim dt As DataTable = m_dtObjTableDB.Copy
    RemoveUnusedColumns(dt)
    dg_table.CopyOverRows(dt)
  End Sub

  Private Sub RemoveUnusedColumns(dataTable As DataTable)
    Dim lowCheck As Boolean = True
    Dim highCheck As Boolean = True
    Dim boolIsOdd As Boolean = False
    Dim intnumOfColumnsRemoved As Integer = 0
    ' The full column count is captured once, so later calls subtract from it rather than from an
    ' already reduced total.
    If m_intMaxTableTotalColumns = 0 Then m_intMaxTableTotalColumns = m_intTableTotalColumns
    If dataTable.Columns.Contains("RecordIndex") Then dataTable.Columns.Remove("RecordIndex")

    m_lstLowHeatersNotEmpty = New List(Of Integer)
    m_lstHighHeatersNotEmpty = New List(Of Integer)
    ' Every column from index 1 on must be named like Low_n or High_n. A flag is cleared only if
    ' the table has rows, so a pair can be removed only when the table is empty. For example, with
    ' GrowthDay, Low_1, High_1 and no rows, at i=2 index 1 is removed twice.
    For i = 1 To dataTable.Columns.Count - 1
      Dim strColumnName = dataTable.Columns.Item(i - intnumOfColumnsRemoved).ColumnName
      Dim intPeltierNumber = CInt(strColumnName.Split("_")(1))
      For j = 0 To dataTable.Rows.Count - 1
        If strColumnName.Contains("High") Then
          highCheck = False
          Exit For
        Else
          lowCheck = False
          Exit For
        End If
      Next

      ' The flags are checked only on even i, the High column of each pair.
      If i Mod 2 = 0 Then
        boolIsOdd = True
      Else
        boolIsOdd = False
      End If

      If boolIsOdd Then

        If highCheck And lowCheck Then
          ' Removing the same index twice drops the Low column and then the High column that
          ' shifted into its place.
          dataTable.Columns.RemoveAt(i - intnumOfColumnsRemoved - 1)
          dataTable.Columns.RemoveAt(i - intnumOfColumnsRemoved - 1)
          intnumOfColumnsRemoved += 2
        Else
          m_lstHighHeatersNotEmpty.Add(intPeltierNumber)
          m_lstLowHeatersNotEmpty.Add(intPeltierNumber)
        End If
        lowCheck = True
        highCheck = True
      End If
    Next
    m_intTableTotalColumns = m_intMaxTableTotalColumns - intnumOfColumnsRemoved
  End Sub
  ''' <summary>
  ''' The arrays are allocated only by the parameterised constructor.
  ''' </summary>
  Private Structure RadiantHeatersHistoryRecordData
    Public GrowthDay As Int16
    Public RecordIndex As UInt16

    Public Low() As Int32
    Public High() As Int32

    Public Sub New(NofHeaters As Int32)
      ReDim Low(NofHeaters)
      ReDim High(NofHeaters)
    End Sub
  End Structure

End Class
