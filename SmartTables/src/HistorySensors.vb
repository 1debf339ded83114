''' <summary>
''' Turns blocks of history records from conv_buf into rows of a DataTable. The constructor fixes
''' the display columns, the table name and a record size taken from History_Struct. CopyData
''' unpacks every record of a block into a History_Struct and puts it on m_objRecordsQueue.
''' AddReceivedRecordToDB then takes one record off that queue and writes it as a row, scaling and
''' formatting its values. So CopyData must fill the queue before rows can be added.
''' m_intCurrentPCIndex is left holding the RecordIndex of the last record unpacked.
''' </summary>
Public Class HistorySensors
	Inherits cSmartistoryTable

	Protected m_intOffset As Integer

	Public Sub New()
		_ShowColumnsHeader = True
		m_objHistoryRecord = New History_Struct
		' The size is measured on a throwaway instance and later stored as m_intRecordSize, so
		' adding or retyping a History_Struct field changes the record size this table expects.
		struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
		DalnoMex.Utilities.DisposeObject(m_objHistoryRecord)

		' Display names follow History_Struct's field order without Growth_Day and RecordIndex,
		' which AddReceivedRecordToDB writes under their own column names.
		m_strListDBTableColumnsNames.AddRange(New String() {"Time", "Hum", "Avg Temp", "Target Temp", "Max Temp", "Min Temp", "Temp1", "Temp2", "Temp3", "Out Temp", "Water", "Feed"})

		m_strTableName = "History"

		' Column names and the table name are assigned first, so they are already in place when
		' CreateHistoryDBTable runs.
		CreateHistoryDBTable()

		select_last_row = True

		m_intRecordSize = struct_size

		m_intTableCommandID = 15
	End Sub

	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
		Me.IsHistoryTable = True

		m_objPropertyTable = CreateObjectReference(GetType(HistoryIndexes).Name, False, True)

	End Sub

	''' <summary>
	''' Every field is a two-byte Short or UShort, and CopyData reads them in declaration order, so
	''' this order and the order of the calls there must match.
	''' </summary>
	Public Structure History_Struct
		Dim TTime As Short
		Dim Growth_Day As Short
		Dim Hum As Short
		Dim Avg As Short
		Dim Target As Short
		Dim Max_Temp As Short
		Dim Min_Temp As Short
		Dim Temp1 As Short
		Dim Temp2 As Short
		Dim Temp3 As Short
		Dim Out_Temp As Short
		Dim Water As UShort
		Dim Feed As UShort
		Dim RecordIndex As UShort
	End Structure


	Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
		Dim index As Short = 0
		Try

			' A block with m_intNofRecordsInBlock of zero or less runs no iterations and queues
			' nothing; the same index variable carries through all records of the block.
			For i As Short = 0 To m_intNofRecordsInBlock - 1
				m_objHistoryRecord = New History_Struct
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.TTime, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Growth_Day, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Hum, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Avg, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Target, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Max_Temp, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Min_Temp, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Temp1, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Temp2, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Temp3, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Out_Temp, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Water, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Feed, data_direction, index)
				DalnoMex.Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)

				' Overwritten on each record, so after the loop it holds the RecordIndex of the
				' block's last record.
				m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

				m_objRecordsQueue.Enqueue(m_objHistoryRecord)

				DalnoMex.Utilities.DisposeObject(m_objHistoryRecord)
			Next
		Catch ex As Exception
			DalnoMex.Utilities.DisposeObject(m_objHistoryRecord)
			' The bare Throw keeps the original stack trace, and records queued before the failure
			' stay in the queue.
			Throw
		End Try
	End Sub

	Public Overrides Sub SetRowsAndColsNum()
		m_intTableTotalColumns = 13
		m_intTableTotalRows = m_dtObjTableDB.Rows.Count
	End Sub

	Protected Overrides Sub AddReceivedRecordToDB()
		' Records leave the queue in the order CopyData added them.
		m_objQueueRecord = m_objRecordsQueue.Dequeue

		m_objTableRecordToAdd = m_dtObjTableDB.NewRow
		m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.Growth_Day
		m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

		' The index is read back from the new row with Val and recorded in m_intListAddedIndexes
		' before the row is added.
		m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

		' TTime becomes a whole-hour label: 7 gives "07:00".
		m_objTableRecordToAdd("Time") = String.Format("{0:00}", m_objQueueRecord.TTime) & ":00"
		' A raw value of -10 gives -1 and is shown as the marker string; 652 gives 65.2, formatted
		' as "65".
		m_objTableRecordToAdd("Hum") = IIf(m_objQueueRecord.Hum / 10 = -1, "SM_NOT_DEFINE", String.Format("{0:0}", m_objQueueRecord.Hum / 10))
		' Raw 10000 or 10100 (100 or 101 after dividing by 100) become the marker string; 2350
		' gives 23.5, which TempToView converts and is shown with one decimal. The same rule holds
		' for each temperature column.
		m_objTableRecordToAdd("Avg Temp") = IIf(m_objQueueRecord.Avg / 100 = 100 Or m_objQueueRecord.Avg / 100 = 101, "SM_NOT_DEFINE", String.Format("{0:0.0}", TempToView(m_objQueueRecord.Avg / 100, False)))
		m_objTableRecordToAdd("Target Temp") = IIf(m_objQueueRecord.Target / 100 = 100 Or m_objQueueRecord.Target / 100 = 101, "SM_NOT_DEFINE", String.Format("{0:0.0}", TempToView(m_objQueueRecord.Target / 100, False)))
		m_objTableRecordToAdd("Max Temp") = IIf(m_objQueueRecord.Max_Temp / 100 = 100 Or m_objQueueRecord.Max_Temp / 100 = 101, "SM_NOT_DEFINE", String.Format("{0:0.0}", TempToView(m_objQueueRecord.Max_Temp / 100, False)))
		m_objTableRecordToAdd("Min Temp") = IIf(m_objQueueRecord.Min_Temp / 100 = 100 Or m_objQueueRecord.Min_Temp / 100 = 101, "SM_NOT_DEFINE", String.Format("{0:0.0}", TempToView(m_objQueueRecord.Min_Temp / 100, False)))
		m_objTableRecordToAdd("Temp1") = IIf(m_objQueueRecord.Temp1 / 100 = 100 Or m_objQueueRecord.Temp1 / 100 = 101, "SM_NOT_DEFINE", String.Format("{0:0.0}", TempToView(m_objQueueRecord.Temp1 / 100, False)))
		m_objTableRecordToAdd("Temp2") = IIf(m_objQueueRecord.Temp2 / 100 = 100 Or m_objQueueRecord.Temp2 / 100 = 101, "SM_NOT_DEFINE", String.Format("{0:0.0}", TempToView(m_objQueueRecord.Temp2 / 100, False)))
		m_objTableRecordToAdd("Temp3") = IIf(m_objQueueRecord.Temp3 / 100 = 100 Or m_objQueueRecord.Temp3 / 100 = 101, "SM_NOT_DEFINE", String.Format("{0:0.0}", TempToView(m_objQueueRecord.Temp3 / 100, False)))
		' Like the other temperatures, this one is formatted with TempToView.
		m_objTableRecordToAdd("Out Temp") = IIf(m_objQueueRecord.Out_Temp / 100 = 100 Or m_objQueueRecord.Out_Temp / 100 = 101, "SM_NOT_DEFINE", String.Format("{0:0.0}", TempToView(m_objQueueRecord.Out_Temp / 100, False)))
		' Water and Feed are copied as raw unsigned values with no scaling or marker check.
		m_objTableRecordToAdd("Water") = m_objQueueRecord.Water
		m_objTableRecordToAdd("Feed") = m_objQueueRecord.Feed

		m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

		DalnoMex.Utilities.DisposeObject(m_objQueueRecord)

		DalnoMex.Utilities.DisposeObject(m_objTableRecordToAdd)

	End Sub

End Class
