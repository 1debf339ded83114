' Builds and fills the scale history table for one controller, with columns laid out by the
' controller type and by whether the setup runs as broiler or breeder. InitializeTable chooses the
' layout, sets PP_Typt5 and the record size, and lists the column names before the table is
' created. CopyData then parses each block into records: every record holds a broiler section and
' a breeder section, and each record is put on the queue. AddReceivedRecordToDB dequeues one
' record per call and writes into a row only the section for the active mode. PrepareMDT removes
' the field rows of the unused mode and of the scales the controller type lacks.
Option Explicit On
Imports DalnoMex
Imports DalnoMex.CommandsProtocolToDevicesConstants
Imports DalnoMex.ControlParameters
Imports DalnoMex.Utilities

Public Class HistoryScalesBroBreAsBroNewVer33
	Inherits PlatinumPro.cPlatinumProHistoryTable

	''' <summary>
	''' Holds one scale's figures, with fields in the order GetScaleData reads them from the buffer.
	''' Reordering the fields without changing that method breaks the parse.
	''' </summary>
	Private Structure ControllerScaleHistoryData
		Public Uniformity As UInt16

		''' <summary>
		''' Num Of weights that the uniformity calculated from
		''' </summary>
		Public NumOfWeights As UInt16

		''' <summary>
		''' [g]
		''' </summary>
		Public Weight As UInt16

		''' <summary>
		''' This is the only signed field; it is divided by 1000 for display, like Weight.
		''' </summary>
		Public DailyGain As Int16

		''' <summary>
		''' Standard Deviation premils of weight [g]
		''' </summary>
		Public StandardDev As UInt16

		''' <summary>
		''' Unlike StandardDev, the table gets CV as the raw value with no division.
		''' </summary>
		Public CV As UInt16
	End Structure

	''' <summary>
	''' One parsed history record. The Bro and Bre arrays are indexed by the scale enums, so their
	''' lengths must cover the largest enum value that CopyData writes.
	''' </summary>
	Private Structure ScaleHistoryRecordData
		Public GrowthDay As Int16
		Public RecordIndex As UInt16
		Public ControllerScaleDataBro() As ControllerScaleHistoryData
		Public ControllerScaleDataBre() As ControllerScaleHistoryData

		''' <summary>
		''' ReDim takes an upper bound, so NofScales = 11 gives indices 0 to 11, twelve entries per
		''' array.
		''' </summary>
		Public Sub New(ByVal NofScales As Integer)
			' A structure starts from default values, so GrowthDay and RecordIndex stay zero
			' until they are read.
			ReDim Me.ControllerScaleDataBro(NofScales)
			ReDim Me.ControllerScaleDataBre(NofScales)
		End Sub
	End Structure

	''' <summary>
	''' Broiler slots for T5-type controllers; TotalScales (3) is the multiplier for the column
	''' count.
	''' </summary>
	Private Enum ScalesTypesOldPlatinum
		Common = 0
		Scale1
		Scale2
		TotalScales
	End Enum

	''' <summary>
	''' Broiler slots for the other controllers; TotalScales (5) is the column multiplier. CopyData
	''' also loops this enum over breeder indices.
	''' </summary>
	Private Enum ScalesTypes
		Common = 0
		Scale1
		Scale2
		Scale3
		Scale4
		TotalScales
	End Enum

	''' <summary>
	''' Breeder slots for the older breeder types; TotalScales (4) is both the column multiplier and
	''' the array bound passed to the record.
	''' </summary>
	Private Enum ScalesTypesBreOldPlatinum
		Female = 0
		Male
		Scale1
		Scale2
		TotalScales
	End Enum

	''' <summary>
	''' Breeder slots for the other controllers; TotalScales (6) is both the column multiplier and
	''' the record array bound.
	''' </summary>
	Public Enum ScalesTypesBre
		Female = 0
		Male
		Scale1
		Scale2
		Scale3
		Scale4
		TotalScales
	End Enum

	Private m_enumToScale As ScalesTypes

	''' <summary>
	''' Broiler column suffixes, appended to each scale enum name (for example "Scale1_DailyGain").
	''' Six suffixes drive the column count in InitializeTable.
	''' </summary>
	Private m_listStrScaleTableColumnsSuffix As List(Of String) = New List(Of String)() From {"_Weight",
														 "_DailyGain",
														 "_Uniformity",
														 "_StandardDev",
														 "_CV",
														 "_NumOfWeights"}

	Private m_listStrMultiLanguageFileColumnsKey As List(Of String) = New List(Of String)() From {
	  "ScaleHistoryColumnsHeader_BroNew"}

	''' <summary>
	''' Total column counts for broiler mode; only element 0 is read, by SetRowsAndColsNum.
	''' </summary>
	Private m_listIntNOFColumnsPerScaleMode As New List(Of Integer)

	'*****Bre begin
	Private m_enumToScaleBre As ScalesTypesBre

	''' <summary>
	''' Breeder suffixes have no DailyGain, so each breeder scale adds five columns, not six.
	''' </summary>
	Private m_listStrScaleTableColumnsSuffixBre As List(Of String) = New List(Of String)() From {
															 "_Weight",
															 "_Uniformity",
															 "_StandardDev",
															 "_CV",
															 "_NumOfWeights"}

	Private m_listStrMultiLanguageFileColumnsKeyBre As List(Of String) = New List(Of String)() From {
	  "ScaleHistoryColumnsHeader_BreNew"}

	Private m_listIntNOFColumnsPerScaleModeBre As New List(Of Integer)
	'*****Bre end

	Private Const recordFormat = "{0}{2}{1}"

	''' <summary>
	''' True for the T5 broiler types and for the older breeder types. It selects the smaller record
	''' layout in CopyData, PrepareMDT and AddReceivedRecordToDB.
	''' </summary>
	Private PP_Typt5 As Boolean
	''' <summary>
	''' Sets the table name and command ID 336, and asks the base class to show column headers and
	''' select the last row.
	''' </summary>
	Public Sub New()

		_ShowColumnsHeader = True
		m_strTableName = "Scale History"
		select_last_row = True

		m_intTableCommandID = 336
	End Sub

	Public Overrides Property TableDB As DataTable
		Get
			Return MyBase.TableDB
		End Get
		Set(value As DataTable)
			MyBase.TableDB = value
			If value IsNot Nothing Then

				Dim index = value.Rows.Count

			End If

		End Set
	End Property


	''' <summary>
	''' The getter always reads the mode from the program setup. A value set here goes to
	''' m_enumAsBroBre and does not change what the getter returns.
	''' </summary>
	Public Overrides Property AsBroBre As DalnoMex.BroAsBre
		Get
			Return CType(m_objProgramSetup.AsBroBre, DalnoMex.BroAsBre)
		End Get
		Set(value As DalnoMex.BroAsBre)
			m_enumAsBroBre = value
		End Set
	End Property


	''' <summary>
	''' Must run before CopyData and AddReceivedRecordToDB: it sets PP_Typt5, the record size and
	''' the column names that they rely on. The base initialisation runs first, so
	''' m_enumPlatinumType and the program setup are read after it.
	''' </summary>
	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object,
															 Optional RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

		' The mode picks the suffix list and the enums; the controller type then picks the smaller
		' or the larger layout.
		Select Case AsBroBre
			Case BroAsBre.PlatinumBroAsBroNewVer33
				m_listIntNOFColumnsPerScaleMode.Clear()

				Select Case m_enumPlatinumType
					Case Is = ControllerType.PlatinumProT5, ControllerType.PlatinumProT5Upgrade
						' Sized as the record CopyData reads for T5: broiler slots 0 to 2 (Common,
						' Scale1, Scale2) and breeder slots 0 to 3 (Female to Scale2).
						Dim objRecordT5 As New ScaleHistoryRecordData(2)
						ReDim objRecordT5.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Scale2)
						m_objHistoryRecord = objRecordT5

						' The total is 6 suffixes × 3 slots + 1 = 19 columns.
						m_listIntNOFColumnsPerScaleMode.Add(
							m_listStrScaleTableColumnsSuffix.Count * ScalesTypesOldPlatinum.TotalScales + 1)

						' Looping ScalesTypes from Common to Scale2 yields the same names as the
						' older enum: "Common", "Scale1" and "Scale2".
						For intScaleIndex As ScalesTypes = ScalesTypes.Common To ScalesTypes.Scale2
							For intSuffixColmnIndex As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
								m_strListDBTableColumnsNames.Add(intScaleIndex.ToString _
																								+ m_listStrScaleTableColumnsSuffix(intSuffixColmnIndex))
							Next
						Next

						' Adds a second entry equal to the first; SetRowsAndColsNum reads only
						' element 0.
						m_listIntNOFColumnsPerScaleMode.Add(
														m_listStrScaleTableColumnsSuffix.Count * ScalesTypesOldPlatinum.TotalScales + 1)

						PP_Typt5 = True

					Case Else
						' With a bound of 11, each array has 12 entries. That covers broiler
						' indices 0 to 4 and breeder indices 0 to 5 as CopyData writes them.
						m_objHistoryRecord = New ScaleHistoryRecordData(11)

						' The total is 6 × 5 + 1 = 31 columns, for Common and Scale1 to Scale4.
						m_listIntNOFColumnsPerScaleMode.Add(
						m_listStrScaleTableColumnsSuffix.Count * ScalesTypes.TotalScales + 1)

						For intScaleIndex As ScalesTypes = ScalesTypes.Common To ScalesTypes.Scale4
							For intSuffixColmnIndex As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
								m_strListDBTableColumnsNames.Add(intScaleIndex.ToString _
																								+ m_listStrScaleTableColumnsSuffix(intSuffixColmnIndex))
							Next
						Next

						m_listIntNOFColumnsPerScaleMode.Add(
														m_listStrScaleTableColumnsSuffix.Count * ScalesTypes.TotalScales + 1)


						PP_Typt5 = False
				End Select
			Case Else
				m_listIntNOFColumnsPerScaleModeBre.Clear()

				Select Case m_enumPlatinumType
					' The older breeder types share the smaller layout, and PP_Typt5 is set to
					' True for them too.
					Case Is = ControllerType.BreedersT5, ControllerType.BreedersT5Upgrade, ControllerType.BreedersT4,
						ControllerType.PlatinumProTE
						' A bound of 4 gives indices 0 to 4, covering Female to Scale2.
						m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypesBreOldPlatinum.TotalScales)
						' The total is 5 suffixes × 4 slots + 1 = 21 columns.
						m_listIntNOFColumnsPerScaleModeBre.Add(
						  m_listStrScaleTableColumnsSuffixBre.Count * ScalesTypesBreOldPlatinum.TotalScales + 1)

						For intScaleIndex As ScalesTypesBreOldPlatinum = ScalesTypesBreOldPlatinum.Female To ScalesTypesBreOldPlatinum.Scale2
							For intSuffixColmnIndex As Integer = 0 To m_listStrScaleTableColumnsSuffixBre.Count - 1
								m_strListDBTableColumnsNames.Add(intScaleIndex.ToString _
																								+ m_listStrScaleTableColumnsSuffixBre(intSuffixColmnIndex))
							Next
						Next

						m_listIntNOFColumnsPerScaleModeBre.Add(
														m_listStrScaleTableColumnsSuffixBre.Count * ScalesTypesBreOldPlatinum.TotalScales + 1)
						PP_Typt5 = True
					Case Else
						' A bound of 6 gives indices 0 to 6, covering Female to Scale4.
						m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypesBre.TotalScales)
						' The total is 5 × 6 + 1 = 31 columns.
						m_listIntNOFColumnsPerScaleModeBre.Add(
						  m_listStrScaleTableColumnsSuffixBre.Count * ScalesTypesBre.TotalScales + 1)

						For intScaleIndex As ScalesTypesBre = ScalesTypesBre.Female To ScalesTypesBre.Scale4
							For intSuffixColmnIndex As Integer = 0 To m_listStrScaleTableColumnsSuffixBre.Count - 1
								m_strListDBTableColumnsNames.Add(intScaleIndex.ToString _
																								+ m_listStrScaleTableColumnsSuffixBre(intSuffixColmnIndex))
							Next
						Next

						m_listIntNOFColumnsPerScaleModeBre.Add(
						  m_listStrScaleTableColumnsSuffixBre.Count * ScalesTypesBre.TotalScales + 1)
						PP_Typt5 = False

				End Select
		End Select


		' The record size comes from the template record that the chosen branch built. Each branch
		' must set m_objHistoryRecord before this point.
		struct_size = DalnoMex.Utilities.sizeof(m_objHistoryRecord)
		m_intRecordSize = struct_size

		DalnoMex.Utilities.DisposeObject(m_objHistoryRecord)

		' Keeps the growth day column out of the column organising done by the base class.
		m_strListOrganiseColumnsToIgnore.AddRange(New String() {"GROWTHDAY"})

		' Runs last, once the column names list and the record size are filled in.
		CreateHistoryDBTable()


	End Sub


	''' <summary>
	''' Parses m_intNofRecordsInBlock records from conv_buf. index is shared across all reads, so
	''' every read continues where the last one stopped. Each record is queued for
	''' AddReceivedRecordToDB, and m_intCurrentPCIndex ends as the RecordIndex of the last record.
	''' </summary>
	Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
		' conv_buf holds the block from index 1 on, as the message assembly fills it.
		Dim index As Integer = 1

		' A new record is built on each pass, so no scale data carries over from the previous
		' record.
		For i = 0 To m_intNofRecordsInBlock - 1
			Try
				If PP_Typt5 Then
					' The buffer order for T5 is GrowthDay, RecordIndex, broiler Scale1, Scale2,
					' broiler Common, breeder Scale1, Scale2, Male, Female. Both sections are
					' always read, whatever the mode.
					m_objHistoryRecord = New ScaleHistoryRecordData(7)

					ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, index)
					ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)

					' The scales come before Common in the buffer, so Common is read after the
					' loop.
					For intScaleIndex As ScalesTypesOldPlatinum = ScalesTypesOldPlatinum.Scale1 To ScalesTypesOldPlatinum.Scale2

						GetScaleData(m_objHistoryRecord.ControllerScaleDataBro(intScaleIndex),
												 index)
					Next

					GetScaleData(m_objHistoryRecord.ControllerScaleDataBro(ScalesTypesOldPlatinum.Common),
											 index)


					' Breeder Scale1 and Scale2 are slots 2 and 3 in the breeder array.
					For intScaleIndex As ScalesTypesBreOldPlatinum = ScalesTypesBreOldPlatinum.Scale1 To ScalesTypesBreOldPlatinum.Scale2

						GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(intScaleIndex),
												 index)
					Next


					GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Male),
											 index)

					GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Female),
											 index)

				Else
					' The larger layout has the same order, with four broiler scales and four
					' breeder scales.
					m_objHistoryRecord = New ScaleHistoryRecordData(11)

					ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, index)
					ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)

					For intScaleIndex As ScalesTypes = ScalesTypes.Scale1 To ScalesTypes.Scale4

						GetScaleData(m_objHistoryRecord.ControllerScaleDataBro(intScaleIndex),
												 index)
					Next

					GetScaleData(m_objHistoryRecord.ControllerScaleDataBro(ScalesTypes.Common),
											 index)


					' This loops ScalesTypes values 2 to 5 (Scale2 to TotalScales) as breeder
					' indices. In ScalesTypesBre those are Scale1 to Scale4, so the breeder scales
					' fill slots 2 to 5.
					For intScaleIndex As ScalesTypes = ScalesTypes.Scale2 To ScalesTypes.TotalScales

						GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(intScaleIndex),
												 index)
					Next

					' Male and then Female end each record, after the breeder scales.
					GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBre.Male),
											 index)

					GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBre.Female),
											 index)
				End If


			Catch ex As Exception
				' A parse error is logged and not rethrown, so the record is still queued with
				' whatever fields were filled.
				WriteErrorToFile("HistoryScale", "CopyData", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
			End Try


			Try

				' Progress is recorded as the record's own index, taken from the data rather than
				' from the loop counter.
				m_intCurrentPCIndex = CType(m_objHistoryRecord.RecordIndex, Long)

				m_objRecordsQueue.Enqueue(m_objHistoryRecord)
			Catch ex As Exception
				DisposeObject(m_objHistoryRecord)

				WriteErrorToFile("HistoryScale", "CopyData", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
				' A queueing failure stops the whole block: the error is logged and raised again
				' with the original exception's text.
				Throw New Exception(ex.ToString)
			End Try

			DisposeObject(m_objHistoryRecord)

		Next

	End Sub


	''' <summary>
	''' Reads one scale's six fields in structure order and advances the shared index. It passes the
	''' fixed direction value 1 for every field, whatever direction CopyData was given. An error is
	''' logged and not rethrown, so the caller goes on with the next scale.
	''' </summary>
	Private Sub GetScaleData(ByRef OutputRecordData As ControllerScaleHistoryData, ByRef index As Integer)
		Try
			ElementConverterA(conv_buf, OutputRecordData.Uniformity, 1, index)
			ElementConverterA(conv_buf, OutputRecordData.NumOfWeights, 1, index)
			ElementConverterA(conv_buf, OutputRecordData.Weight, 1, index)
			ElementConverterA(conv_buf, OutputRecordData.DailyGain, 1, index)
			ElementConverterA(conv_buf, OutputRecordData.StandardDev, 1, index)
			ElementConverterA(conv_buf, OutputRecordData.CV, 1, index)


		Catch ex As Exception
			WriteErrorToFile("HistoryScale", "GetScaleData", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
		End Try

	End Sub


	''' <summary>
	''' The column count comes from the list that InitializeTable filled for the current mode; the
	''' row count is the current number of rows in the table.
	''' </summary>
	Public Overrides Sub SetRowsAndColsNum()
		Dim index As Integer = 0

		Select Case AsBroBre

			Case BroAsBre.PlatinumBroAsBroNewVer33
				' This throws if InitializeTable has not filled the list for this mode.
				m_intTableTotalColumns = m_listIntNOFColumnsPerScaleMode(index)

			Case Else
				m_intTableTotalColumns = m_listIntNOFColumnsPerScaleModeBre(index)
		End Select

		m_intTableTotalRows = m_dtObjTableDB.Rows.Count

	End Sub

	''' <summary>
	''' Works on a copy, so RecordIndex is left out of the grid but stays in m_dtObjTableDB, where
	''' AddReceivedRecordToDB reads it.
	''' </summary>
	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable,
																													 ByVal SelectedLanguage As Lang)
		Dim dt As DataTable
		dt = m_dtObjTableDB.Copy

		dt.Columns.Remove("RecordIndex")

		dg_table.CopyOverRows(dt)


	End Sub

	''' <summary>
	''' Removes the field rows that the active mode and controller type cannot show, then lets the
	''' base class build the table from what is left.
	''' </summary>
	Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

		Select Case AsBroBre
			Case BroAsBre.PlatinumBroAsBroNewVer33
				' In broiler mode every breeder field goes: Female, Male and Scale1 to Scale4,
				' five fields each, with no DailyGain.
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_CV")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_NumOfWeights")

				RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_CV")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_NumOfWeights")


				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_CV")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_NumOfWeights")

				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_CV")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_NumOfWeights")


				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_CV")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_NumOfWeights")

				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_CV")
				RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_NumOfWeights")

				' T5 broiler tables have only Common, Scale1 and Scale2, so the fields for Scale3
				' and Scale4 are removed too.
				If PP_Typt5 Then
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Weight")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_DailyGain")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Uniformity")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_StandardDev")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_CV")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_NumOfWeights")

					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Weight")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_DailyGain")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Uniformity")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_StandardDev")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_CV")
					RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_NumOfWeights")
				End If
			Case Else
				' In breeder mode every broiler field goes: Common and Scale1 to Scale4, six
				' fields each.
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_DailyGain")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_CV")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_NumOfWeights")

				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_DailyGain")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_CV")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_NumOfWeights")

				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_DailyGain")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_CV")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_NumOfWeights")

				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_DailyGain")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_CV")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_NumOfWeights")

				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Weight")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_DailyGain")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Uniformity")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_StandardDev")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_CV")
				RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_NumOfWeights")

				' The older breeder types stop at Scale2, so the breeder fields for Scale3 and
				' Scale4 are removed.
				If PP_Typt5 Then
					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Weight")
					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Uniformity")
					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_StandardDev")
					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_CV")
					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_NumOfWeights")

					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Weight")
					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Uniformity")
					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_StandardDev")
					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_CV")
					RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_NumOfWeights")
				End If
		End Select

		' Runs after the removals, so the base class sees only the rows that are kept.
		Return MyBase.PrepareMDT(SelectedLanguage, isWeb)
	End Function


	''' <summary>
	''' Takes one record from the queue that CopyData filled and adds it as one row. Each call
	''' removes exactly one record, so it is called once per queued record.
	''' </summary>
	Protected Overrides Sub AddReceivedRecordToDB()
		m_objQueueRecord = m_objRecordsQueue.Dequeue
		m_objTableRecordToAdd = m_dtObjTableDB.NewRow

		m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
		m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

		' Records the index of the added row in m_intListAddedIndexes, converted by Val.
		m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

		' Weights show three decimals, or two when the unit is lb. For example, a converted value
		' of 2.45 shows as "2.450" in the first case and "2.45" in the second.
		Dim strFormat As String = "{0:0.000}"
		If weight_unit = WeightUnits.lb Then
			strFormat = "{0:0.00}"
		End If
		Dim str As String

		Select Case AsBroBre
			Case BroAsBre.PlatinumBroAsBroNewVer33

				' Declared as Object, so Weight and the other members are reached by late binding
				' in this branch.
				Dim scale As Object
				If PP_Typt5 Then
					Dim enScale As ScalesTypesOldPlatinum

					scale = m_objQueueRecord.ControllerScaleDataBro(ScalesTypesOldPlatinum.Common)

					' Weight is in grams and is divided by 1000 before conversion. For example,
					' 2450 becomes 2.45.
					m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString _
									+ "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))

					m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString _
											+ "_DailyGain") = String.Format(strFormat, WeightToViewNoFormat(scale.DailyGain / 1000))
					m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString _
											+ "_Uniformity") = scale.Uniformity

					' The T5 Common columns get Weight, DailyGain, Uniformity and NumOfWeights
					' only. StandardDev and CV are not written for this layout.
					m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights


					For enScale = ScalesTypesOldPlatinum.Scale1 To ScalesTypesOldPlatinum.Scale2

						scale = m_objQueueRecord.ControllerScaleDataBro(enScale)

						' recordFormat puts argument 2 between arguments 0 and 1, so ("Scale1",
						' "Weight", "_") gives "Scale1_Weight", matching the names built in
						' InitializeTable.
						str = String.Format(recordFormat, enScale.ToString, "Weight", "_")
						' Only scale columns that exist in the table are written. Common and
						' breeder columns are written without this check, so they must be among
						' the columns created in InitializeTable.
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
						End If


						str = String.Format(recordFormat, enScale.ToString, "DailyGain", "_")
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = String.Format(strFormat, WeightToViewNoFormat(scale.DailyGain / 1000))
						End If

						str = String.Format(recordFormat, enScale.ToString, "Uniformity", "_")
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = scale.Uniformity
						End If

						str = String.Format(recordFormat, enScale.ToString, "NumOfWeights", "_")
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = scale.NumOfWeights
						End If
					Next
				Else

					' The larger broiler layout writes all six fields for Common and for Scale1 to
					' Scale4.
					Dim enScale As ScalesTypes

					scale = m_objQueueRecord.ControllerScaleDataBro(ScalesTypes.Common)

					m_objTableRecordToAdd(ScalesTypes.Common.ToString _
									+ "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))

					m_objTableRecordToAdd(ScalesTypes.Common.ToString _
											+ "_DailyGain") = String.Format(strFormat, WeightToViewNoFormat(scale.DailyGain / 1000))
					m_objTableRecordToAdd(ScalesTypes.Common.ToString _
											+ "_Uniformity") = scale.Uniformity

					' StandardDev is scaled like Weight, by 1000 before conversion; CV is written
					' unchanged.
					m_objTableRecordToAdd(ScalesTypes.Common.ToString _
											+ "_StandardDev") = String.Format(strFormat, WeightToViewNoFormat(scale.StandardDev / 1000))

					m_objTableRecordToAdd(ScalesTypes.Common.ToString _
											+ "_CV") = scale.CV

					m_objTableRecordToAdd(ScalesTypes.Common.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights


					For enScale = ScalesTypes.Scale1 To ScalesTypes.Scale4

						scale = m_objQueueRecord.ControllerScaleDataBro(enScale)

						str = String.Format(recordFormat, enScale.ToString, "Weight", "_")
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
						End If


						str = String.Format(recordFormat, enScale.ToString, "DailyGain", "_")
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = String.Format(strFormat, WeightToViewNoFormat(scale.DailyGain / 1000))
						End If

						str = String.Format(recordFormat, enScale.ToString, "Uniformity", "_")
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = scale.Uniformity
						End If

						str = String.Format(recordFormat, enScale.ToString, "StandardDev", "_")
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = String.Format(strFormat, WeightToViewNoFormat(scale.StandardDev / 1000))
						End If

						str = String.Format(recordFormat, enScale.ToString, "CV", "_")
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = scale.CV
						End If

						str = String.Format(recordFormat, enScale.ToString, "NumOfWeights", "_")
						If m_objTableRecordToAdd.Table.Columns.Contains(str) Then
							m_objTableRecordToAdd(str) = scale.NumOfWeights
						End If
					Next
				End If


				' The row is added only after all its columns are set. The queued record and the
				' row object are then passed to DisposeObject.
				m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
				DisposeObject(m_objQueueRecord)


				DisposeObject(m_objTableRecordToAdd)

			Case Else
				' In breeder mode the scale is typed, and each column is named directly as the
				' enum name plus a suffix.
				Dim scale As ControllerScaleHistoryData

				If PP_Typt5 Then

					' The older breeder layout writes Weight, Uniformity and NumOfWeights for
					' Female, Male, Scale1 and Scale2. StandardDev and CV are not written.
					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Female)

					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Female.ToString _
									+ "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Female.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Female.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights

					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Male)

					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Male.ToString _
									 + "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Male.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Male.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights


					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Scale1)

					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale1.ToString _
									+ "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale1.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale1.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights

					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Scale2)

					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale2.ToString _
									 + "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale2.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale2.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights

				Else

					' The larger breeder layout writes all five fields for Female, Male and Scale1
					' to Scale4, from slots 0 to 5 of the breeder array.
					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Female)

					m_objTableRecordToAdd(ScalesTypesBre.Female.ToString _
									 + "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Female.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBre.Female.ToString _
											+ "_StandardDev") = String.Format(strFormat, WeightToViewNoFormat(scale.StandardDev / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Female.ToString _
											+ "_CV") = scale.CV
					m_objTableRecordToAdd(ScalesTypesBre.Female.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights

					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Male)

					m_objTableRecordToAdd(ScalesTypesBre.Male.ToString _
									 + "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Male.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBre.Male.ToString _
											+ "_StandardDev") = String.Format(strFormat, WeightToViewNoFormat(scale.StandardDev / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Male.ToString _
											+ "_CV") = scale.CV
					m_objTableRecordToAdd(ScalesTypesBre.Male.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights

					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Scale1)

					m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString _
									 + "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString _
											+ "_StandardDev") = String.Format(strFormat, WeightToViewNoFormat(scale.StandardDev / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString _
											+ "_CV") = scale.CV
					m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights

					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Scale2)

					m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString _
									 + "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString _
											+ "_StandardDev") = String.Format(strFormat, WeightToViewNoFormat(scale.StandardDev / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString _
											+ "_CV") = scale.CV
					m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights

					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Scale3)

					m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString _
									 + "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString _
											+ "_StandardDev") = String.Format(strFormat, WeightToViewNoFormat(scale.StandardDev / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString _
											+ "_CV") = scale.CV
					m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights

					scale = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Scale4)

					m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString _
									 + "_Weight") = String.Format(strFormat, WeightToViewNoFormat(scale.Weight / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString _
											+ "_Uniformity") = scale.Uniformity
					m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString _
											+ "_StandardDev") = String.Format(strFormat, WeightToViewNoFormat(scale.StandardDev / 1000))
					m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString _
											+ "_CV") = scale.CV
					m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString _
											+ "_NumOfWeights") = scale.NumOfWeights

				End If


				' The breeder row is added and released in the same way as the broiler row.
				m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
				DisposeObject(m_objQueueRecord)


				DisposeObject(m_objTableRecordToAdd)

		End Select

	End Sub
End Class
