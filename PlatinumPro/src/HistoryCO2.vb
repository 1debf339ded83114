' Sets up the CO2 history type. The constructor passes its name and table command ID to the base
' class, and PrepareMDT relabels the minimum, average and maximum columns with PPM display names.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryCO2
	Inherits SensorHistory

	Sub New()
		MyBase.New("CO2")
		m_intTableCommandID = 148
	End Sub

	''' <summary>
	''' The shared list is cleared before the three criteria are added, so repeated calls apply only
	''' these three; UpdateMetadataTableProperty runs only after the list is filled.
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
