' Turns queued ammonia history records into rows of the history table, and relabels the minimum,
' average and maximum columns with PPM display names. The constructor gives the base class its
' name and table command ID. PrepareMDT fills the shared update list and then applies it.
' AddReceivedRecordToDB takes one record from the queue per call.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryAmmonia
	Inherits SensorHistory

	Sub New()
		MyBase.New("Ammonia")
		m_intTableCommandID = 284
	End Sub
#Region "MPT Functionality"
	''' <summary>
	''' Each criterion sets DisplayName on the metadata rows whose column at index 12 holds the
	''' quoted field key; any exception makes the method return False.
	''' </summary>
	Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
		Try
			With m_listObjMTDPropertiesUpdate
				.Clear()
				.Add(New clsMDTUpdatePropertyCriteria(MDT_COLUMNS.DisplayName, SetLanguageKey("PP_Min", New List(Of String) From {" (PPM)"}), m_dtMDTTable.Columns(12).ColumnName & "='HistoryRecord_MinimumValue'"))
				.Add(New clsMDTUpdatePropertyCriteria(MDT_COLUMNS.DisplayName, SetLanguageKey("PP_Avg", New List(Of String) From {" (PPM)"}), m_dtMDTTable.Columns(12).ColumnName & "='HistoryRecord_AverageValue'"))
				.Add(New clsMDTUpdatePropertyCriteria(MDT_COLUMNS.DisplayName, SetLanguageKey("PP_Max", New List(Of String) From {" (PPM)"}), m_dtMDTTable.Columns(12).ColumnName & "='HistoryRecord_MaximumValue'"))
			End With
			UpdateMetadataTableProperty()
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
#End Region
	Protected Overrides Sub AddReceivedRecordToDB()
		Try
			' Everything from here on sits in a Try with an empty Catch, so a failure on any step
			' is not reported to the caller.
			m_objQueueRecord = m_objRecordsQueue.Dequeue 'Take the record to reference
			m_objTableRecordToAdd = m_dtObjTableDB.NewRow 'Create new history record
			Dim Str As String = ""
			' A minimum of exactly 1000 stores LANG_KEY_NA in all three value columns, whatever
			' the average and maximum are; for example, 1000/600/900 stores the key three times.
			If m_objQueueRecord.MinimumValue = 1000 Then
				Str = LANG_KEY_NA
			End If

			m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
			m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
			' The added index is recorded in m_intListAddedIndexes as a number by way of Val.
			m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

			m_objTableRecordToAdd("MinimumValue") = IIf(Str <> "", Str, m_objQueueRecord.MinimumValue)
			m_objTableRecordToAdd("AverageValue") = IIf(Str <> "", Str, m_objQueueRecord.AverageValue)
			m_objTableRecordToAdd("MaximumValue") = IIf(Str <> "", Str, m_objQueueRecord.MaximumValue)

			m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
			DisposeObject(m_objQueueRecord)
			DisposeObject(m_objTableRecordToAdd)
		Catch ex As Exception
		End Try
	End Sub

End Class
