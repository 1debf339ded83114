' Turns queued temperature history records into table rows, converting each value with
' TempToViewNew before storing it. The constructor gives the base class its name and table command
' ID. PrepareMDT is not overridden here.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryTemperature
	Inherits SensorHistory

	Sub New()
		MyBase.New("Temperature")
		m_intTableCommandID = 83
	End Sub

	Protected Overrides Sub AddReceivedRecordToDB()
		m_objQueueRecord = m_objRecordsQueue.Dequeue 'Take the record to reference
		m_objTableRecordToAdd = m_dtObjTableDB.NewRow 'Create new history record
		Dim Str As String = ""
		' Only a minimum of exactly 10000 triggers LANG_KEY_NA, which then replaces all three
		' values; the maximum is not checked.
		If m_objQueueRecord.MinimumValue = 10000 Then
			Str = LANG_KEY_NA
		End If

		m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
		m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
		m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

		' IIf evaluates both branches, so TempToViewNew runs even when the key is stored.
		m_objTableRecordToAdd("AverageValue") = IIf(Str <> "", Str, TempToViewNew(m_objQueueRecord.AverageValue, False))
		m_objTableRecordToAdd("MinimumValue") = IIf(Str <> "", Str, TempToViewNew(m_objQueueRecord.MinimumValue, False))
		m_objTableRecordToAdd("MaximumValue") = IIf(Str <> "", Str, TempToViewNew(m_objQueueRecord.MaximumValue, False))

		m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
		DisposeObject(m_objQueueRecord)
		DisposeObject(m_objTableRecordToAdd)
	End Sub
End Class
