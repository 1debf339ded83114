' Turns blocks of feed history records received from a controller into rows of a DataTable, then
' shows them in a grid. The constructor sets the table name, record size and command ID.
' InitializeTable picks the feeder columns from the memory version and controller type, then calls
' CreateHistoryDBTable. CopyData unpacks every record in conv_buf into m_objRecordsQueue, and
' AddReceivedRecordToDB takes one record off that queue for each call and writes it as a row.
' CopyData must run before AddReceivedRecordToDB so the queue holds records to take.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryFeed
	Inherits cPlatinumProHistoryTable
	Public Sub New()
		m_strTableName = "Feed"
		_ShowColumnsHeader = True
		m_objHistoryRecord = New FeedHistoryRecordData
		' A record is created here only so its size can be measured. It is disposed right after,
		' and the same size is also stored in m_intRecordSize.
		struct_size = sizeof(m_objHistoryRecord)
		DisposeObject(m_objHistoryRecord)
		select_last_row = True
		m_intRecordSize = struct_size
		m_intTableCommandID = 85
	End Sub
	Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
		' Version 17 gives breeder types ten feeders and every other type four. Version 18 and
		' above add FeedPerBird and give AC2000 3G precision only two feeders. Any lower version
		' gets four feeders and no FeedPerBird.
		If MyBase.MemoryVersion = 17 Then
			Select Case m_enumPlatinumType
				Case ControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION
					' These names must match the column keys that AddReceivedRecordToDB writes, or
					' its row assignments will fail.
					m_strListDBTableColumnsNames.AddRange({"FeederTotal", "ChangeTotal", "Feeder_1", "ChangeFeeder_1", "Feeder_2", "ChangeFeeder_2", _
															"Feeder_3", "ChangeFeeder_3", "Feeder_4", "ChangeFeeder_4", "Feeder_5", "ChangeFeeder_5", _
															"Feeder_6", "ChangeFeeder_6", "Feeder_7", "ChangeFeeder_7", "Feeder_8", "ChangeFeeder_8", _
															"Feeder_9", "ChangeFeeder_9", "Feeder_10", "ChangeFeeder_10"})
				Case Else
					m_strListDBTableColumnsNames.AddRange({"FeederTotal", "ChangeTotal", "Feeder_1", "ChangeFeeder_1", "Feeder_2", "ChangeFeeder_2", _
															"Feeder_3", "ChangeFeeder_3", "Feeder_4", "ChangeFeeder_4"})
			End Select
		ElseIf MyBase.MemoryVersion >= 18 Then
			Select Case m_enumPlatinumType
				Case ControllerType.PLATINUM_PLUS_AC2000_3G_PRECISION
					m_strListDBTableColumnsNames.AddRange({"FeederTotal", "ChangeTotal", "FeedPerBird", _
															"Feeder_1", "ChangeFeeder_1", "Feeder_2", "ChangeFeeder_2"})
				Case ControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION
					m_strListDBTableColumnsNames.AddRange({"FeederTotal", "ChangeTotal", "FeedPerBird", _
															"Feeder_1", "ChangeFeeder_1", "Feeder_2", "ChangeFeeder_2", _
															"Feeder_3", "ChangeFeeder_3", "Feeder_4", "ChangeFeeder_4", "Feeder_5", "ChangeFeeder_5", _
															"Feeder_6", "ChangeFeeder_6", "Feeder_7", "ChangeFeeder_7", "Feeder_8", "ChangeFeeder_8", _
															"Feeder_9", "ChangeFeeder_9", "Feeder_10", "ChangeFeeder_10"})
				Case Else
					m_strListDBTableColumnsNames.AddRange({"FeederTotal", "ChangeTotal", "FeedPerBird", _
															"Feeder_1", "ChangeFeeder_1", "Feeder_2", "ChangeFeeder_2", _
															"Feeder_3", "ChangeFeeder_3", "Feeder_4", "ChangeFeeder_4"})
			End Select
		Else
			m_strListDBTableColumnsNames.AddRange({"FeederTotal", "ChangeTotal", "Feeder_1", "ChangeFeeder_1", "Feeder_2", "ChangeFeeder_2", _
													"Feeder_3", "ChangeFeeder_3", "Feeder_4", "ChangeFeeder_4"})
		End If
		' This runs after the column list is complete, so the table is built from the final set
		' for this version and type.
		CreateHistoryDBTable()
	End Sub
	Public Overrides Sub CopyData(data_direction As DataDirection)
		' conv_buf holds the block from index 1 on, as the message assembly fills it.
		Dim intCounter As Integer = 1
		' The loop runs once for each record in the block; a count of zero gives 0 To -1, so
		' nothing is queued.
		Dim intTotalLoops As Integer = m_intNofRecordsInBlock - 1
		For i As Integer = 0 To intTotalLoops
			m_objHistoryRecord = New FeedHistoryRecordData
			With m_objHistoryRecord
				' All calls share intCounter, so the order of these calls is the field order in
				' the buffer. Swapping two of them would shift every field after them.
				ElementConverterA(conv_buf, .GrowthDay, data_direction, intCounter)
				ElementConverterA(conv_buf, .RecordIndex, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeTotal, data_direction, intCounter)
				' All ten feeders are read whatever the controller type, so each record has the
				' same layout in the buffer. Unused feeders are simply not written to the table
				' later.
				ElementConverterA(conv_buf, .ChangeFeeder_1, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeFeeder_2, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeFeeder_3, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeFeeder_4, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeFeeder_5, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeFeeder_6, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeFeeder_7, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeFeeder_8, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeFeeder_9, data_direction, intCounter)
				ElementConverterA(conv_buf, .ChangeFeeder_10, data_direction, intCounter)
				ElementConverterA(conv_buf, .FeederTotal, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_1, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_2, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_3, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_4, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_5, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_6, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_7, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_8, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_9, data_direction, intCounter)
				ElementConverterA(conv_buf, .Feeder_10, data_direction, intCounter)
				' FeedPerBird is in the buffer only from memory version 18, which matches the
				' column lists built in InitializeTable.
				If MyBase.MemoryVersion >= 18 Then
					ElementConverterA(conv_buf, .FeedPerBird, data_direction, intCounter)
				End If
				' After the loop this holds the RecordIndex of the last record in the block.
				m_intCurrentPCIndex = .RecordIndex
			End With
			' The record is a structure, so the queue gets its own copy of the values before the
			' local one is disposed.
			m_objRecordsQueue.Enqueue(m_objHistoryRecord)
			DisposeObject(m_objHistoryRecord)
		Next
		' The counter as it stands after the last field of the last record is kept for later use.
		m_intHistoryIndex = intCounter
	End Sub
	Protected Overrides Sub AddReceivedRecordToDB()
		Try
			m_objQueueRecord = m_objRecordsQueue.Dequeue
			m_objTableRecordToAdd = m_dtObjTableDB.NewRow
			m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
			m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
			' Each stored RecordIndex is also tracked in m_intListAddedIndexes.
			m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
			If MyBase.MemoryVersion >= 18 Then
				' The raw value is divided by 10 before conversion, so a raw 1234 is passed in as
				' 123.4.
				m_objTableRecordToAdd("FeedPerBird") = WeightToViewNoFormat(m_objQueueRecord.FeedPerBird / 10)
			End If
			' -1 and 255 both mean no value and become LANG_KEY_NA; for example, 255 gives NA and
			' 12 stays 12. IIf evaluates both branches, which is harmless here because neither has
			' side effects.
			m_objTableRecordToAdd("ChangeTotal") = IIf((m_objQueueRecord.ChangeTotal = -1) Or (m_objQueueRecord.ChangeTotal = 255), LANG_KEY_NA, m_objQueueRecord.ChangeTotal)
			m_objTableRecordToAdd("ChangeFeeder_1") = IIf((m_objQueueRecord.ChangeFeeder_1 = -1) Or (m_objQueueRecord.ChangeFeeder_1 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_1)
			m_objTableRecordToAdd("ChangeFeeder_2") = IIf((m_objQueueRecord.ChangeFeeder_2 = -1) Or (m_objQueueRecord.ChangeFeeder_2 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_2)
			' AC2000 3G precision has no Feeder_3 or Feeder_4 columns from version 18 on, so those
			' cells are not written for that type.
			If m_enumPlatinumType <> ControllerType.PLATINUM_PLUS_AC2000_3G_PRECISION Then
				m_objTableRecordToAdd("ChangeFeeder_3") = IIf((m_objQueueRecord.ChangeFeeder_3 = -1) Or (m_objQueueRecord.ChangeFeeder_3 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_3)
				m_objTableRecordToAdd("ChangeFeeder_4") = IIf((m_objQueueRecord.ChangeFeeder_4 = -1) Or (m_objQueueRecord.ChangeFeeder_4 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_4)
			End If
			' Feeders 5 to 10 are written only for breeder types, which are the only types given
			' those columns.
			If MyBase.MemoryVersion >= 17 Then
				Select Case m_enumPlatinumType
					Case ControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION
						m_objTableRecordToAdd("ChangeFeeder_5") = IIf((m_objQueueRecord.ChangeFeeder_5 = -1) Or (m_objQueueRecord.ChangeFeeder_5 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_5)
						m_objTableRecordToAdd("ChangeFeeder_6") = IIf((m_objQueueRecord.ChangeFeeder_6 = -1) Or (m_objQueueRecord.ChangeFeeder_6 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_6)
						m_objTableRecordToAdd("ChangeFeeder_7") = IIf((m_objQueueRecord.ChangeFeeder_7 = -1) Or (m_objQueueRecord.ChangeFeeder_7 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_7)
						m_objTableRecordToAdd("ChangeFeeder_8") = IIf((m_objQueueRecord.ChangeFeeder_8 = -1) Or (m_objQueueRecord.ChangeFeeder_8 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_8)
						m_objTableRecordToAdd("ChangeFeeder_9") = IIf((m_objQueueRecord.ChangeFeeder_9 = -1) Or (m_objQueueRecord.ChangeFeeder_9 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_9)
						m_objTableRecordToAdd("ChangeFeeder_10") = IIf((m_objQueueRecord.ChangeFeeder_10 = -1) Or (m_objQueueRecord.ChangeFeeder_10 = 255), LANG_KEY_NA, m_objQueueRecord.ChangeFeeder_10)
				End Select
			End If
			' Each weight is divided by 10, converted, rounded to zero decimals, then truncated by
			' Fix. A raw 12345 enters the conversion as 1234.5.
			m_objTableRecordToAdd("FeederTotal") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.FeederTotal / 10), 0))
			m_objTableRecordToAdd("Feeder_1") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_1 / 10), 0))
			m_objTableRecordToAdd("Feeder_2") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_2 / 10), 0))
			If m_enumPlatinumType <> ControllerType.PLATINUM_PLUS_AC2000_3G_PRECISION Then
				m_objTableRecordToAdd("Feeder_3") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_3 / 10), 0))
				m_objTableRecordToAdd("Feeder_4") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_4 / 10), 0))
			End If
			If MyBase.MemoryVersion >= 17 Then
				Select Case m_enumPlatinumType
					Case ControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION
						m_objTableRecordToAdd("Feeder_5") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_5 / 10), 0))
						m_objTableRecordToAdd("Feeder_6") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_6 / 10), 0))
						m_objTableRecordToAdd("Feeder_7") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_7 / 10), 0))
						m_objTableRecordToAdd("Feeder_8") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_8 / 10), 0))
						m_objTableRecordToAdd("Feeder_9") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_9 / 10), 0))
						m_objTableRecordToAdd("Feeder_10") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_10 / 10), 0))
				End Select
			End If
			' The row is added only if every assignment above succeeded. If any step fails,
			' including the dequeue, the row is dropped and the error is logged.
			m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
		Catch ex As Exception
			' The log entry carries the controller ID and this table's command ID, 85.
			WriteErrorToFile("HistoryFeed", "AddReceivedRecordToDB", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, 0, Nothing)
		End Try
		' These run after both success and failure, so the row and the record are released either
		' way.
		DisposeObject(m_objTableRecordToAdd)
		DisposeObject(m_objQueueRecord)
	End Sub
	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
		' The work is done on a copy, so removing columns for display leaves m_dtObjTableDB and
		' its RecordIndex values intact.
		Dim dtTableCopy As DataTable = m_dtObjTableDB.Copy
		RemoveUnusedColumns(dtTableCopy)
		dg_table.CopyOverRows(dtTableCopy)
	End Sub
	''' <summary>
	''' This is declared but never used in the shown code.
	''' </summary>
	Dim m_lstRemovedColumnIndexes As List(Of Integer)
	''' <summary>
	''' Zero means the column count has not yet been captured. After the first call, it holds the
	''' m_intTableTotalColumns value from that time.
	''' </summary>
	Dim m_intMaxTableTotalColumns As Integer = 0
	Private Sub RemoveUnusedColumns(dataTable As DataTable)
		If m_intMaxTableTotalColumns = 0 Then m_intMaxTableTotalColumns = m_intTableTotalColumns
		If dataTable.Columns.Contains("RecordIndex") Then
			dataTable.Columns.Remove("RecordIndex")
		End If
		' m_intTableTotalColumns is reset on each call to the count captured on the first call.
		m_intTableTotalColumns = m_intMaxTableTotalColumns
	End Sub
	''' <summary>
	''' Change values are Int16 so that -1 can be stored, totals are UInt32, and RecordIndex is
	''' UInt16. The constructor measures this structure to get the record size.
	''' </summary>
	Private Structure FeedHistoryRecordData
		Dim GrowthDay As Int16
		Dim RecordIndex As UInt16
		Dim ChangeTotal As Int16
		Dim ChangeFeeder_1 As Int16
		Dim ChangeFeeder_2 As Int16
		Dim ChangeFeeder_3 As Int16
		Dim ChangeFeeder_4 As Int16
		Dim ChangeFeeder_5 As Int16
		Dim ChangeFeeder_6 As Int16
		Dim ChangeFeeder_7 As Int16
		Dim ChangeFeeder_8 As Int16
		Dim ChangeFeeder_9 As Int16
		Dim ChangeFeeder_10 As Int16
		Dim FeederTotal As UInt32
		Dim Feeder_1 As UInt32
		Dim Feeder_2 As UInt32
		Dim Feeder_3 As UInt32
		Dim Feeder_4 As UInt32
		Dim Feeder_5 As UInt32
		Dim Feeder_6 As UInt32
		Dim Feeder_7 As UInt32
		Dim Feeder_8 As UInt32
		Dim Feeder_9 As UInt32
		Dim Feeder_10 As UInt32
		''' <summary>
		''' FeedPerBird is read from the buffer only at memory version 18 or above; otherwise it
		''' stays zero.
		''' </summary>
		Dim FeedPerBird As Single
	End Structure
End Class
