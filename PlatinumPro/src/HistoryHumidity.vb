' Turns queued humidity history records into table rows and relabels the value columns with
' percent display names. Each stored value is the reading divided by ten and floored, written as a
' whole-number string. PrepareMDT fills and then applies the shared update list.
' AddReceivedRecordToDB consumes one queued record per call.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryHumidity
	Inherits SensorHistory

	Sub New()
		MyBase.New("Humidity")
		m_intTableCommandID = 84
	End Sub

	Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
		Try
			With m_listObjMTDPropertiesUpdate
				.Clear()
				' The filter keys here start with QueueRecord_, so only metadata rows whose
				' index-12 column holds those exact keys get the percent labels.
				.Add(New clsMDTUpdatePropertyCriteria(MDT_COLUMNS.DisplayName, SetLanguageKey("PP_Min", New List(Of String) From {" (%)"}), m_dtMDTTable.Columns(12).ColumnName & "='QueueRecord_MinimumValue'"))
				.Add(New clsMDTUpdatePropertyCriteria(MDT_COLUMNS.DisplayName, SetLanguageKey("PP_Avg", New List(Of String) From {" (%)"}), m_dtMDTTable.Columns(12).ColumnName & "='QueueRecord_AverageValue'"))
				.Add(New clsMDTUpdatePropertyCriteria(MDT_COLUMNS.DisplayName, SetLanguageKey("PP_Max", New List(Of String) From {" (%)"}), m_dtMDTTable.Columns(12).ColumnName & "='QueueRecord_MaximumValue'"))
			End With
			UpdateMetadataTableProperty()
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
	''' <summary>
	''' There is no Try block here, so an exception from the queue, the table or the formatting
	''' reaches the caller.
	''' </summary>
	Protected Overrides Sub AddReceivedRecordToDB()
		m_objQueueRecord = m_objRecordsQueue.Dequeue 'Take the record to reference
		m_objTableRecordToAdd = m_dtObjTableDB.NewRow 'Create new history record
		Dim Str As String = ""


		' LANG_KEY_NA is used only when both conditions hold; a minimum of 1000 with a nonzero
		' maximum is stored as scaled numbers.
		If m_objQueueRecord.MinimumValue = 1000 And m_objQueueRecord.MaximumValue = 0 Then
			Str = LANG_KEY_NA
		End If

		m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
		m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
		m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

		' Value/10 is floored and formatted with no decimals; for example, 457 gives 45.7, which
		' is floored to 45 and stored as "45". IIf evaluates this branch even when the key is
		' stored.
		m_objTableRecordToAdd("AverageValue") = IIf(Str <> "", Str, String.Format("{0:0}", Math.Floor(m_objQueueRecord.AverageValue / 10)))
		m_objTableRecordToAdd("MinimumValue") = IIf(Str <> "", Str, String.Format("{0:0}", Math.Floor(m_objQueueRecord.MinimumValue / 10)))
		m_objTableRecordToAdd("MaximumValue") = IIf(Str <> "", Str, String.Format("{0:0}", Math.Floor(m_objQueueRecord.MaximumValue / 10)))

		m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
		DisposeObject(m_objQueueRecord)
		DisposeObject(m_objTableRecordToAdd)
	End Sub
End Class
