' Sets up a second CO2 history type that uses its own table command ID and relabels the value
' columns with PPM display names. Unlike the ammonia type, this class does not override
' AddReceivedRecordToDB, so it uses the inherited one.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryCO2Ver33
	Inherits SensorHistory

	Sub New()
		MyBase.New("CO2")
		m_intTableCommandID = 337
	End Sub

	''' <summary>
	''' Returns True once the three PPM labels are applied, or False if building or applying the
	''' criteria throws.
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

End Class
