Imports DalnoMex

Public Class Sys_StaticPressure
	Inherits cPlatinumProTable

	''' <summary>
	''' Copied structure from the source.
	''' Data.SysStaticPressure ('SysPar_SP_CurtPosEmergency',...) 
	''' that data is constructed fronds to  him
	''' </summary>
	''' <remarks></remarks>
	Public Structure SysStaticPressure
		''' <summary>
		''' Field order here is not the buffer order; CopyDataVer1 and CopyDataVer2 define the
		''' layout.
		''' </summary>
		Public SideVent As Byte 'SysPar_SP_MinVentUse
		Public Motor As Byte
		Public TR_Start_Fan As Byte 'SysPar_SP_STD_TRStartFan 
		Public STD_MinTunLevel As Byte 'SysPar_SP_STD_MinTunLevel
		Public Wind_Gust As Byte ' SysPar_SP_WindGustTime 
		Public Tunnel_press As Byte 'SysPar_SP_SPressureTunnel
		Public TransitionTunnel As Byte 'SysPar_SP_TransitionalTunnel 
		Public EmergecyOpen As Byte 'SysPar_SP_CurtPosEmergency
		Public Min_Level_Low_Press As Byte ' SysPar_SP_LowSPAlarmMinV
		Public Tunnel_Low_Press As Byte ' SysPar_SP_LowSPAlarmTun,
		Public Press_Produce_Time As Byte '' SysPar_SP_TimeToProduceSPressure,
		Public AtticAdvanceOpen As Byte '' SysPar_SP_AtticAdvOpenTime
		Public SecondPressureFan As Byte 'SysPar_SP_SecondPressureFan
		Public PressEmergencyDelay As Short 'SysPar_SP_EmergencySPressureDelay
		Public Pressure_Low_Temp As Single 'SysPar_SP_LowInTemp
		Public Pressure_Hi_Temp As Single 'SysPar_SP_HighInTemp
		''' <summary>
		''' SecondPressureFanVer2 holds a device id from m_listTunnelFan and is used by VER_2 and
		''' VER_66. SecondPressureFan is the VER_1 Byte form.
		''' </summary>
		Public SecondPressureFanVer2 As Integer
	End Structure

	Public m_structSysPressure As SysStaticPressure
	Protected m_objSysVentLevelsStruct As Sys_VentilationLevels
	Private m_listTunnelFan As New List(Of Integer)

	''' <summary>
	''' side vent is between tab tunnel vent is not
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property TunnelPress As Byte
		Get
			Return m_structSysPressure.Tunnel_press
		End Get
	End Property

	Public ReadOnly Property SideVent As SIDE_VENT
		Get
			' The raw Byte is cast to SIDE_VENT without a range check.
			Return CType(m_structSysPressure.SideVent, SIDE_VENT)
		End Get
	End Property


	Public Sub New()
		m_intTableCommandID = 105
		_ShowColumnsHeader = False
	End Sub

	''' <summary>
	''' Set pointers
	''' </summary>
	''' <param name="TablePreferncesSet"></param>
	''' <remarks></remarks>
	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
										 Optional ByVal RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


		m_objSysVentLevelsStruct = CreateObjectReference("Sys_VentilationLevels", False, True)
		m_objSysVentLevelsStruct.LoadMetadata = Me.LoadMetadata        'ItemList is null when this table get initialized without a datamart  

		'Fill tunnel fans list wth tunnel fans and exhaust fans id
		'only 90 uint can be sent from thw device so m_lsitTunnelFan.IndexOf object need ushout be bigger than 90 
		'HYD-675 availbe sencond press device need to be sent according to the pressure produc bit too preven conf change
		m_listTunnelFan.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID)
		Dim listTunnelFans As New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.DIGITAL_OUT, True))
		For i As Integer = 0 To listTunnelFans.Count - 1
			m_listTunnelFan.Add(listTunnelFans(i))
		Next

		Dim listExhaustFans As New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.DIGITAL_OUT, True))
		For i As Integer = 0 To listExhaustFans.Count - 1
			m_listTunnelFan.Add(listExhaustFans(i))
		Next

	End Sub

	''' <summary>
	''' Function manipulate the data between the buffer which is come from arp (or go to arp) and the struct of Sys_StaticPressure.
	''' </summary>
	''' <param name="data_direction">The direction of the copy of the data.</param>
	''' <remarks></remarks>
	Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
		' Any other Table_Version copies nothing, so the structure keeps its previous values in
		' both directions.
		Select Case Table_Version
			Case DalnoMex.TableVersion.Ver_1
				CopyDataVer1(data_direction)
			Case DalnoMex.TableVersion.Ver_2, DalnoMex.TableVersion.Ver_66
				CopyDataVer2(data_direction)
		End Select
	End Sub

	''' <summary>
	''' Function manipulate the data between the buffer which is come from arp (or go to arp) and the struct of Sys_StaticPressure.
	''' This function serve for version 1 until version 15.
	''' </summary>
	''' <param name="data_direction">The direction of the copy of the data.</param>
	''' <remarks></remarks>
	Protected Sub CopyDataVer1(ByVal data_direction As DataDirection)
		Dim i As Integer
		Dim spare As Byte

		' The order of these calls is the VER_1 buffer layout, starting at offset 1. Reordering,
		' adding or removing one shifts every field after it.
		i = 1
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.SideVent, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Motor, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.TR_Start_Fan, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.STD_MinTunLevel, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Wind_Gust, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Tunnel_press, data_direction, i)  'The Pressure of the tunnel
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.TransitionTunnel, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.EmergecyOpen, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Min_Level_Low_Press, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Tunnel_Low_Press, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Press_Produce_Time, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.AtticAdvanceOpen, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.SecondPressureFan, data_direction, i)
		' The spare Byte keeps PressEmergencyDelay and the two temperatures at their buffer
		' offsets. Its value is never used.
		Utilities.ElementConverterA(conv_buf, spare, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.PressEmergencyDelay, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Pressure_Low_Temp, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Pressure_Hi_Temp, data_direction, i)

	End Sub

	''' <summary>
	''' New copy data was written in order to change SecondPressureFan from byte to Integer 
	''' This function serve for version 1 from version 16
	''' </summary>
	''' <param name="data_direction"></param>
	''' <remarks></remarks>
	Protected Sub CopyDataVer2(ByVal data_direction As DataDirection)
		Dim i As Integer
		Dim spare As Byte
		Dim spareShort As Short

		' The order of these calls is the buffer layout for VER_2 and VER_66, and it differs from
		' VER_1. Pressure_Low_Temp comes first, and SecondPressureFanVer2 replaces the Byte
		' SecondPressureFan. Motor is not in this layout, so it keeps whatever it held before.
		i = 1
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Pressure_Low_Temp, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Pressure_Hi_Temp, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.SecondPressureFanVer2, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.PressEmergencyDelay, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.SideVent, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.TR_Start_Fan, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.STD_MinTunLevel, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Wind_Gust, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Tunnel_press, data_direction, i)  'The Pressure of the tunnel
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.TransitionTunnel, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.EmergecyOpen, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Min_Level_Low_Press, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Tunnel_Low_Press, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.Press_Produce_Time, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_structSysPressure.AtticAdvanceOpen, data_direction, i)
		' The spare Byte pads the layout and is never stored in the structure.
		Utilities.ElementConverterA(conv_buf, spare, data_direction, i)
		' The trailing spare Short exists only from memory version 27 on, so older devices get a
		' buffer shorter by that Short. Both directions must skip or include it the same way.
		If Not m_intMemoryVersion < 27 Then
			Utilities.ElementConverterA(conv_buf, spareShort, data_direction, i)
		End If

	End Sub


	''' <summary>
	''' Function load the data from the DB into dg_table and maybe update this data.
	''' </summary>
	''' <param name="dg_table">The table data grid. Except to returns with the data from the source.</param>
	''' <param name="row_num">Number of row (of dg_table) the data insert into. Returns with the last row (of dg_table) her the data insert into.</param>
	''' <param name="combo_row_index"></param>
	''' <param name="header_row_index">Not in use in this table.</param>
	''' <param name="Decimal_row_index">Not in use in this table.</param>
	''' <param name="combo_strings"></param>
	''' <remarks></remarks>
	Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable,
											   ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

		' This raises the stored structure value itself, not only the displayed one. The next
		' transmit sends FirstTunnelLevel when the device value was lower.
		If m_structSysPressure.Tunnel_Low_Press < m_objConfigurator.GetConfiguration(ConfigurationType.Program).FirstTunnelLevel Then
			m_structSysPressure.Tunnel_Low_Press = m_objConfigurator.GetConfiguration(ConfigurationType.Program).FirstTunnelLevel
		End If


		' The row order here must match the fixed indices used by
		' ConvertDataFromStructureToDataTableVer2 and UpdateStruct. In V mode that is rows 0 to 11
		' ending with AtticAdvOpenTime; otherwise it is rows 0 to 8 ending with SecondPressureFan.
		With dg_table

			.AddRow()
			.Item(row_num, 0) = "SysPar_SP_WindGustTime"
			.Item(increase(row_num), 1) = m_structSysPressure.Wind_Gust

			.AddRow()
			.Item(row_num, 0) = "SysPar_SP_SPressureTunnel"
			.Item(increase(row_num), 1) = m_structSysPressure.Tunnel_press

			.AddRow()
			.Item(row_num, 0) = "SysPar_SP_TransitionalTunnel"
			.Item(increase(row_num), 1) = m_structSysPressure.TransitionTunnel

			.AddRow()
			.Item(row_num, 0) = "SysPar_SP_MinVentUse"
			.Item(increase(row_num), 1) = m_structSysPressure.SideVent

			' LowInTemp and HighInTemp are added only in V mode, at rows 4 and 5. CheckValidation
			' relies on LowInTemp sitting directly above HighInTemp.
			If m_objConfigurator.GetConfiguration(ConfigurationType.Program).VentMode = DalnoMex.VentMode.VENT_MODE_V Then

				.AddRow()
				.Item(row_num, 0) = "SysPar_SP_LowInTemp"
				.Item(increase(row_num), 1) = DiffToView(m_structSysPressure.Pressure_Low_Temp)

				.AddRow()
				.Item(row_num, 0) = "SysPar_SP_HighInTemp"
				.Item(increase(row_num), 1) = DiffToView(m_structSysPressure.Pressure_Hi_Temp)
			End If

			.AddRow()
			.Item(row_num, 0) = "SysPar_SP_EmergencySPressureDelay"
			.Item(increase(row_num), 1) = m_structSysPressure.PressEmergencyDelay

			.AddRow()
			.Item(row_num, 0) = "SysPar_SP_CurtPosEmergency"
			.Item(increase(row_num), 1) = m_structSysPressure.EmergecyOpen


			If m_objConfigurator.GetConfiguration(ConfigurationType.Program).VentMode = DalnoMex.VentMode.VENT_MODE_V Then


				.AddRow()
				.Item(row_num, 0) = "SysPar_SP_LowSPAlarmMinV"
				.Item(increase(row_num), 1) = m_structSysPressure.Min_Level_Low_Press


				.AddRow()
				.Item(row_num, 0) = "SysPar_SP_LowSPAlarmTun"
				.Item(increase(row_num), 1) = m_structSysPressure.Tunnel_Low_Press


				.AddRow()
				.Item(row_num, 0) = "SysPar_SP_TimeToProduceSPressure"
				.Item(increase(row_num), 1) = m_structSysPressure.Press_Produce_Time

				.AddRow()
				.Item(row_num, 0) = "SysPar_SP_AtticAdvOpenTime"
				.Item(increase(row_num), 1) = m_structSysPressure.AtticAdvanceOpen

			Else

				.AddRow()
				.Item(row_num, 0) = "SysPar_SP_STD_MinTunLevel"
				.Item(increase(row_num), 1) = m_structSysPressure.STD_MinTunLevel

				.AddRow()
				.Item(row_num, 0) = "SysPar_SP_STD_TRStartFan"
				.Item(increase(row_num), 1) = m_structSysPressure.TR_Start_Fan

				.AddRow()
				.Item(row_num, 0) = "SysPar_SP_SecondPressureFan"
				' Shows the position of the device id in m_listTunnelFan, or -1 when the id is not
				' in the list.
				.Item(increase(row_num), 1) = m_listTunnelFan.IndexOf(m_structSysPressure.SecondPressureFanVer2)
			End If

		End With

	End Sub

	Public Overrides Sub SetRowsAndColsNum()
		m_intTableTotalColumns = 2 'value | name 
		m_intTableTotalRows = 10
		' V mode needs 12 rows, indices 0 to 11. Other modes get 11, matching rows 0 to 10 written
		' by ConvertDataFromStructureToDataTableVer1.
		If m_objConfigurator.GetConfiguration(ConfigurationType.Program).VentMode = DalnoMex.VentMode.VENT_MODE_V Then
			m_intTableTotalRows += 2
		Else
			m_intTableTotalRows += 1
		End If
	End Sub

	''' <summary>
	''' Split the field SysPressure_STD_SecondPressureFan for the web
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
		Try
			If m_enumVentMode = DalnoMex.VentMode.STANDARD Then

				'The field SysPressure_STD_SecondPressureFan includes 2 sub-fields that link to the DevicesGroupsManager.
				'This message is too long for the screen.  Therefore we will split this field into 2 diferent rows 
				With MetadataTable

					' Only the first row whose FieldName is SysPressure_STD_SecondPressureFan is
					' replaced.
					Dim row As DataRow = .Select(String.Format("{0}='{1}'", "FieldName", "SysPressure_STD_SecondPressureFan")).FirstOrDefault()
					Dim index As Integer = .Rows.IndexOf(row)

					Dim newRow As DataRow = .NewRow
					newRow.ItemArray = .Rows(index).ItemArray.Clone()

					Dim LangKey As String = newRow.Item("LangKey")
					' Count - 1 > 1 holds only when at least two fans follow the NONE entry. With
					' zero or one fan the list offers only LangKey_NONE.
					If m_listTunnelFan.Count - 1 > 1 Then
						'Fill FirstPressureDevice
						Dim firstPressureListOfValueString As String = "<ListOfValues>LangKey_NONE:"
						'only 90 uint can be sent from thw device so m_lsitTunnelFan.IndexOf object need ushout be bigger than 90 
						For Each id In m_listTunnelFan
							If id <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
								Dim Number As Integer = m_objDevicesGroupsManager.DeviceNumber(id)
								If m_objDevicesGroupsManager.GroupKeyName(CUInt(id)) = "TunnelFan" Then
									' Each entry has the form
									' "LangKey_ParametersOnly_2||$DeviceGroup_TunnelFan||3" for
									' tunnel fan number 3. Entries are joined with ":" after the
									' leading LangKey_NONE, in m_listTunnelFan order.
									firstPressureListOfValueString += String.Format("LangKey_ParametersOnly_2" + "{0}$DeviceGroup_TunnelFan" + "{1}" + "{2}",
																					 "||", "||", Number) & ":"


								ElseIf m_objDevicesGroupsManager.GroupKeyName(CUInt(id)) = "ExhaustFan" Then
									firstPressureListOfValueString += String.Format("LangKey_ParametersOnly_2" + "{0}$DeviceGroup_ExhaustFan" + "{1}" + "{2}",
																					 "||", "||", Number) & ":"
								End If

							End If
						Next
						' The string always holds at least one ":" after LangKey_NONE, so
						' LastIndexOf never returns -1 here.
						firstPressureListOfValueString = firstPressureListOfValueString.Substring(0, firstPressureListOfValueString.LastIndexOf(":"))  'Remove the last ":" from string

						newRow("LangKey") = LangKey.Replace("<ListOfValues>", firstPressureListOfValueString)
					Else

						LangKey.Replace("<ListOfValues>", "<ListOfValues>LangKey_NONE")

						newRow("LangKey") = LangKey.Replace("<ListOfValues>", "<ListOfValues>LangKey_NONE")



					End If
					' Inserting after the old row and then removing the old one leaves the
					' modified copy at the original position. If the field is missing, IndexOf
					' returns -1, Rows(-1) throws, and the method returns False through the Catch.
					.Rows.InsertAt(newRow, index + 1)
					.Rows.RemoveAt(index)

				End With
			End If

			Return True

		Catch ex As Exception
			' Any failure is logged and reported as False; the exception is not rethrown.
			Utilities.WriteErrorToFile("Sys_StaticPressure",
									  "PrepareMDT",
									  Nothing,
									  Nothing,
									  ex.ToString(), Nothing, Nothing, "", Nothing, Nothing, Nothing)
			Return False
		End Try
	End Function

	''' <summary>
	''' Function updates the data grid table with the data from the struct which is originally came from arp.
	''' </summary>
	''' <param name="dg_table">The table data grid. Except to returns with the data from the source.</param>
	''' <remarks></remarks>
	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

		Select Case Table_Version
			Case DalnoMex.TableVersion.Ver_1
				ConvertDataFromStructureToDataTableVer1(dg_table)
			Case DalnoMex.TableVersion.Ver_2, DalnoMex.TableVersion.Ver_66
				ConvertDataFromStructureToDataTableVer2(dg_table)
		End Select

	End Sub

	Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As datagridTable)

		If m_objConfigurator.GetConfiguration(ConfigurationType.Program).VentMode = DalnoMex.VentMode.VENT_MODE_V Then
			dg_table.Item(0, 1) = m_structSysPressure.Wind_Gust
			dg_table.Item(1, 1) = m_structSysPressure.Tunnel_press
			dg_table.Item(2, 1) = m_structSysPressure.TransitionTunnel
			dg_table.Item(3, 1) = m_structSysPressure.SideVent
			dg_table.Item(4, 1) = (DiffToView(m_structSysPressure.Pressure_Low_Temp))
			dg_table.Item(5, 1) = (DiffToView(m_structSysPressure.Pressure_Hi_Temp))
			dg_table.Item(6, 1) = m_structSysPressure.PressEmergencyDelay
			dg_table.Item(7, 1) = m_structSysPressure.EmergecyOpen
			dg_table.Item(8, 1) = m_structSysPressure.Min_Level_Low_Press
			'Changed vent level to tunnel level value. value gets set to value in row 8 
			dg_table.Item(9, 1) = m_structSysPressure.Tunnel_Low_Press
			dg_table.Item(10, 1) = m_structSysPressure.Press_Produce_Time
			dg_table.Item(11, 1) = m_structSysPressure.AtticAdvanceOpen
			SetLowSPAlarmTunnel(dg_table)
		Else
			dg_table.Item(0, 1) = m_structSysPressure.Wind_Gust
			dg_table.Item(1, 1) = m_structSysPressure.Tunnel_press
			dg_table.Item(2, 1) = m_structSysPressure.TransitionTunnel
			dg_table.Item(3, 1) = m_structSysPressure.SideVent
			dg_table.Item(4, 1) = m_structSysPressure.PressEmergencyDelay
			dg_table.Item(5, 1) = m_structSysPressure.EmergecyOpen
			dg_table.Item(6, 1) = m_structSysPressure.STD_MinTunLevel
			dg_table.Item(7, 1) = m_structSysPressure.TR_Start_Fan
			' Motor is shown as a language key, for example Motor = 1 gives "LangKey_SlowFast1".
			dg_table.Item(8, 1) = String.Format("LangKey_SlowFast{0}", m_structSysPressure.Motor)
			dg_table.Item(9, 1) = m_structSysPressure.Press_Produce_Time
			' VER_1 shows the Byte SecondPressureFan as text, while VER_2 shows an index into
			' m_listTunnelFan.
			dg_table.Item(10, 1) = Get2ndPressureString()
		End If

		'should happen on end of each ConvertDataFromStructureToDataTableVerX function
		UpdateHelpArray(dg_table)

	End Sub

	Public Sub ConvertDataFromStructureToDataTableVer2(ByRef dg_table As datagridTable)

		If m_objConfigurator.GetConfiguration(ConfigurationType.Program).VentMode = DalnoMex.VentMode.VENT_MODE_V Then
			dg_table.Item(0, 1) = m_structSysPressure.Wind_Gust
			dg_table.Item(1, 1) = m_structSysPressure.Tunnel_press
			dg_table.Item(2, 1) = m_structSysPressure.TransitionTunnel
			dg_table.Item(3, 1) = m_structSysPressure.SideVent
			dg_table.Item(4, 1) = (DiffToView(m_structSysPressure.Pressure_Low_Temp))
			dg_table.Item(5, 1) = (DiffToView(m_structSysPressure.Pressure_Hi_Temp))
			dg_table.Item(6, 1) = m_structSysPressure.PressEmergencyDelay
			dg_table.Item(7, 1) = m_structSysPressure.EmergecyOpen
			dg_table.Item(8, 1) = m_structSysPressure.Min_Level_Low_Press
			'limit tunnel pressure to firsttunnellevel (MANUAL/AUTO FIRST TUN ONLY)
			If m_structSysPressure.Tunnel_Low_Press < m_objConfigurator.GetConfiguration(ConfigurationType.Program).FirstTunnelLevel Then
				m_structSysPressure.Tunnel_Low_Press = m_objConfigurator.GetConfiguration(ConfigurationType.Program).FirstTunnelLevel
			End If
			dg_table.Item(9, 1) = m_structSysPressure.Tunnel_Low_Press
			dg_table.Item(10, 1) = m_structSysPressure.Press_Produce_Time
			dg_table.Item(11, 1) = m_structSysPressure.AtticAdvanceOpen
			'Changed vent level to tunnel level value. value gets set to value in row 8 
			SetLowSPAlarmTunnel(dg_table)
		Else
			dg_table.Item(0, 1) = m_structSysPressure.Wind_Gust
			dg_table.Item(1, 1) = m_structSysPressure.Tunnel_press
			dg_table.Item(2, 1) = m_structSysPressure.TransitionTunnel
			dg_table.Item(3, 1) = m_structSysPressure.SideVent
			dg_table.Item(4, 1) = m_structSysPressure.PressEmergencyDelay
			dg_table.Item(5, 1) = m_structSysPressure.EmergecyOpen
			dg_table.Item(6, 1) = m_structSysPressure.STD_MinTunLevel
			dg_table.Item(7, 1) = m_structSysPressure.TR_Start_Fan
			' A device id not in m_listTunnelFan shows as -1.
			dg_table.Item(8, 1) = m_listTunnelFan.IndexOf(m_structSysPressure.SecondPressureFanVer2)
		End If

		'should happen on end of each ConvertDataFromStructureToDataTableVerX function
		UpdateHelpArray(dg_table)

	End Sub



	''' <summary>
	''' Changed vent level to tunnel level value. value gets set to value in row 8 
	''' </summary>
	''' <param name="dg_table"></param>
	Private Sub SetLowSPAlarmTunnel(ByRef dg_table As datagridTable)
		' This reads m_objProgramSetup, not m_objConfigurator, for VentMode and FirstTunnelLevel.
		' With FirstTunnelLevel = 0, row 9 is left as already written.
		If (m_objProgramSetup.VentMode = DalnoMex.VentMode.VENT_MODE_V) AndAlso m_objProgramSetup.FirstTunnelLevel > 0 Then
			' Row 9 is shown as FirstTunnelLevel when it is lower; otherwise it is rewritten from
			' Tunnel_Low_Press.
			If dg_table.Item(9, 1) < Convert.ToInt32(m_objProgramSetup.FirstTunnelLevel) Then
				dg_table.Item(9, 1) = m_objProgramSetup.FirstTunnelLevel
			Else
				dg_table.Item(9, 1) = m_structSysPressure.Tunnel_Low_Press
			End If
		End If
	End Sub

	''' <summary>
	''' Function updates the struct which is orginaly came from arp with the data from the data grid 
	''' table which is came from the user form the GUI.
	''' </summary>
	''' <param name="dg_table">Conatins the data came from the user.</param>
	''' <param name="AbortTransmit"></param>
	''' <remarks></remarks>
	Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

		If (m_objProgramSetup.VentMode = DalnoMex.VentMode.VENT_MODE_V) Then
			m_structSysPressure.Wind_Gust = dg_table.Item(0, 1)
			m_structSysPressure.Tunnel_press = dg_table.Item(1, 1)
			m_structSysPressure.TransitionTunnel = dg_table.Item(2, 1)
			m_structSysPressure.SideVent = dg_table.Item(3, 1)
			' Temperatures are shown through DiffToView and stored back through DiffToTransmit, so
			' the two conversions must stay paired.
			m_structSysPressure.Pressure_Low_Temp = DiffToTransmit(dg_table.Item(4, 1))
			m_structSysPressure.Pressure_Hi_Temp = DiffToTransmit(dg_table.Item(5, 1))
			m_structSysPressure.PressEmergencyDelay = dg_table.Item(6, 1)
			m_structSysPressure.EmergecyOpen = dg_table.Item(7, 1)
			m_structSysPressure.Min_Level_Low_Press = dg_table.Item(8, 1)

			' Tunnel_Low_Press becomes the larger of rows 8 and 9, so it is never below the
			' min-vent low-pressure alarm level. For example, row 8 = 12 and row 9 = 8 store 12.
			' CByte throws on text or on values outside 0 to 255.
			If CByte(dg_table.Item(8, 1)) > CByte(dg_table.Item(9, 1)) Then
				m_structSysPressure.Tunnel_Low_Press = dg_table.Item(8, 1)
			Else
				m_structSysPressure.Tunnel_Low_Press = dg_table.Item(9, 1)
			End If
			m_structSysPressure.Press_Produce_Time = dg_table.Item(10, 1)
			m_structSysPressure.AtticAdvanceOpen = dg_table.Item(11, 1)
		Else
			m_structSysPressure.Wind_Gust = dg_table.Item(0, 1)
			m_structSysPressure.Tunnel_press = dg_table.Item(1, 1)
			m_structSysPressure.TransitionTunnel = dg_table.Item(2, 1)
			m_structSysPressure.SideVent = dg_table.Item(3, 1)
			m_structSysPressure.PressEmergencyDelay = dg_table.Item(4, 1)
			m_structSysPressure.EmergecyOpen = dg_table.Item(5, 1)
			m_structSysPressure.STD_MinTunLevel = dg_table.Item(6, 1)
			m_structSysPressure.TR_Start_Fan = dg_table.Item(7, 1)
			If Table_Version = DalnoMex.TableVersion.Ver_1 Then
				' VER_1 rows 8 to 10 hold the motor key text, produce time and second fan text.
				m_structSysPressure.Motor = CByte(CStr(dg_table.Item(8, 1)).Replace("LangKey_SlowFast", ""))
				m_structSysPressure.Press_Produce_Time = dg_table.Item(9, 1)
				m_structSysPressure.SecondPressureFan = Parse2ndPressureString(CStr(dg_table.Item(10, 1)))
			Else
				' Row 8 holds an index into m_listTunnelFan. An index outside 0 to Count - 1 throws
				' ArgumentOutOfRangeException instead of storing a device id.
				m_structSysPressure.SecondPressureFanVer2 = m_listTunnelFan(dg_table.Item(8, 1))
			End If
		End If

	End Sub

	''' <summary>
	''' Reads back the text written by Get2ndPressureString, or a plain number. Other text keeps the
	''' current value.
	''' </summary>
	Private Function Parse2ndPressureString(ByVal text As String) As Byte
		If text = "LangKey_NONE" Then Return 0
		If text IsNot Nothing AndAlso text.Contains("||") Then text = text.Substring(text.LastIndexOf("||") + 2)
		If IsNumeric(text) Then Return CByte(text)
		Return m_structSysPressure.SecondPressureFan
	End Function

	''' <summary>
	''' Update a structure according to the data table
	''' </summary>
	''' <param name="dg_table"></param>
	''' <remarks></remarks>
	Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
		' Values are looked up by field name, so this path does not depend on row order. The STD
		' fan choice is still an index into m_listTunnelFan.
		If (m_objProgramSetup.VentMode = DalnoMex.VentMode.VENT_MODE_V) Then
			m_structSysPressure.Wind_Gust = GetValueFromGridByName(dg_table, "SysPar_SP_WindGustTime")
			m_structSysPressure.Tunnel_press = GetValueFromGridByName(dg_table, "SysPar_SP_SPressureTunnel")
			m_structSysPressure.TransitionTunnel = GetValueFromGridByName(dg_table, "SysPar_SP_TransitionalTunnel")
			m_structSysPressure.SideVent = GetValueFromGridByName(dg_table, "SysPar_SP_MinVentUse")
			m_structSysPressure.Pressure_Low_Temp = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_SP_LowInTemp"))
			m_structSysPressure.Pressure_Hi_Temp = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_SP_HighInTemp"))
			m_structSysPressure.PressEmergencyDelay = GetValueFromGridByName(dg_table, "SysPar_SP_EmergencySPressureDelay")
			m_structSysPressure.EmergecyOpen = GetValueFromGridByName(dg_table, "SysPar_SP_CurtPosEmergency")
			m_structSysPressure.Min_Level_Low_Press = GetValueFromGridByName(dg_table, "SysPar_SP_LowSPAlarmMinV")
			m_structSysPressure.Tunnel_Low_Press = GetValueFromGridByName(dg_table, "SysPar_SP_LowSPAlarmTun")
			m_structSysPressure.Press_Produce_Time = GetValueFromGridByName(dg_table, "SysPar_SP_TimeToProduceSPressure")
			m_structSysPressure.AtticAdvanceOpen = GetValueFromGridByName(dg_table, "SysPar_SP_AtticAdvOpenTime")
		Else
			m_structSysPressure.Wind_Gust = GetValueFromGridByName(dg_table, "SysPar_SP_WindGustTime")
			m_structSysPressure.Tunnel_press = GetValueFromGridByName(dg_table, "SysPar_SP_SPressureTunnel")
			m_structSysPressure.TransitionTunnel = GetValueFromGridByName(dg_table, "SysPar_SP_TransitionalTunnel")
			m_structSysPressure.SideVent = GetValueFromGridByName(dg_table, "SysPar_SP_MinVentUse")
			m_structSysPressure.PressEmergencyDelay = GetValueFromGridByName(dg_table, "SysPar_SP_EmergencySPressureDelay")
			m_structSysPressure.EmergecyOpen = GetValueFromGridByName(dg_table, "SysPar_SP_CurtPosEmergency")
			m_structSysPressure.STD_MinTunLevel = GetValueFromGridByName(dg_table, "SysPar_SP_STD_MinTunLevel")
			m_structSysPressure.TR_Start_Fan = GetValueFromGridByName(dg_table, "SysPar_SP_STD_TRStartFan")
			m_structSysPressure.SecondPressureFanVer2 = m_listTunnelFan(GetValueFromGridByName(dg_table, "SysPar_SP_SecondPressureFan"))
		End If

	End Sub

	Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
		' SideVent is the only value this table adds to the shared variables list.
		VariablesList.Add(m_structSysPressure.SideVent)
	End Sub


	''' <summary>
	''' Function returns the min and max value that can be insert into dt_table.Rows[row_num][col_num] cell.
	''' </summary>
	''' <param name="row_num">The row of the cell to check the boundaries on.</param>
	''' <param name="col_num">The column of the cell to check the boundaries on.</param>
	''' <param name="dt_table">The table to check on.</param>
	''' <returns>NumericMinMaxValueObject object which include the min/max value and a message if needed.</returns>
	''' <remarks></remarks>
	Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
		m_objNumricMinMaxValue.MaxValue = 0 'Default value
		m_objNumricMinMaxValue.MinValue = 0 'Default value
		m_objNumricMinMaxValue.Message = ""

		' Only the text before the first "." is matched, so a name with a suffix still selects its
		' rule. Any row not listed gets MinValue = MaxValue = 0 and an empty message.
		Dim firstColumn As String = CStr(dt_table.Rows(row_num).Item(0)).Split(".")(0)

		If m_objConfigurator.GetConfiguration(ConfigurationType.Program).VentMode = DalnoMex.VentMode.VENT_MODE_V Then

			Select Case firstColumn
				Case "SysPar_SP_LowInTemp"
					m_objNumricMinMaxValue = GetPressureLowIncomingTempBoundaries(dt_table)
				Case "SysPar_SP_HighInTemp"
					m_objNumricMinMaxValue = GetPressureHighIncomingTempBoundaries()
				Case "SysPar_SP_LowSPAlarmTun"
					m_objNumricMinMaxValue = GetLowStaticPressureAlarmMinLevelTunnelBoundaries(m_objConfigurator.GetConfiguration(ConfigurationType.Program).FirstTunnelLevel, dt_table)
				Case "SysPar_SP_LowSPAlarmMinV"
					m_objNumricMinMaxValue = GetLowStaticPressureAlarmMinLevelMinVentVBoundaries(dt_table, m_objConfigurator.GetConfiguration(ConfigurationType.Program).FirstTunnelLevel)
			End Select

		Else
			Select Case firstColumn
				Case "SysPressure_STD_TRStartFan", "SysPar_SP_STD_TRStartFan"
					'we need max number of rows for combo box

					'We get the max number of rows for combox box from the number of options in MDT

					'Used to get the maximum number of options for a drop down list.  rows start at 0 therefore we have to take 1 from the number of options to get the maximum number of options for the drop down list.
					m_objNumricMinMaxValue.MaxValue = dt_table.Rows(row_num - 1)(col_num)

					'Used to get the first option of the dropdown list.

					m_objNumricMinMaxValue.MinValue = 0

			End Select
		End If


		Return m_objNumricMinMaxValue

	End Function

	''' <summary>
	''' Function validates the data came from the user to the data grid table just before transfer the data into the struct. 
	''' If one of the values isn't vaild the function returns error code and a message according to the type of the problem.
	''' </summary>
	''' <param name="value">The value been insert by the user.</param>
	''' <param name="row_num">The row number of the cell.</param>
	''' <param name="col_num">The column number of the cell.</param>
	''' <param name="TableDataBeforeChange">The data of the table before change and without the change just been done (if has). It needs to validates the changes.</param>
	''' <returns>Return CheckValidationResult object which includes a flag of vaild input and appropriate error message if needed.</returns>
	''' <remarks></remarks>
	Public Overrides Function CheckValidation(ByVal value As String, _
											  ByVal row_num As Integer, _
											  ByVal col_num As Integer, _
											  ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

		m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
		m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Success_0
		m_objCheckValidationResult.ErrorMsg = ""

		Dim firstColumn As String = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)   'Get the name of the value that was changed. eg "SysPar_Wind_Gust"
		Dim rowStr As String = firstColumn.ToString.Split(".")(0)

		'Check default validation; if fails then use the old value
		Dim defaultValidation = MyBase.CheckDefaultValidation(value)
		' When CheckDefaultValidation returns True, the cell is reset to the value in help_array,
		' so the new entry is discarded.
		If defaultValidation Then
			'set the new value in the modified table
			m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
		Else

			If m_objConfigurator.GetConfiguration(ConfigurationType.Program).VentMode = DalnoMex.VentMode.VENT_MODE_V Then

				Select Case firstColumn

					Case "SysPar_SP_WindGustTime"
						If Me.m_intMemoryVersion < 22 Then
						End If
					Case "SysPar_SP_LowInTemp"
						Dim lowTempNumricMinMaxValueObject As NumricMinMaxValueObject = GetPressureLowIncomingTempBoundaries(TableDataBeforeChange)
						Dim lowTempMaxValue As Single = lowTempNumricMinMaxValueObject.MaxValue
						Dim lowTempMinValue As Single = lowTempNumricMinMaxValueObject.MinValue


					Case "SysPar_SP_HighInTemp"
						Dim highTempNumricMinMaxValueObject As NumricMinMaxValueObject = GetPressureHighIncomingTempBoundaries()
						Dim highTempMaxValue As Single = highTempNumricMinMaxValueObject.MaxValue
						Dim highTempMinValue As Single = highTempNumricMinMaxValueObject.MinValue

						' When the new high temperature is below the low temperature in the row
						' above, the low one is lowered to match. For example, high = -5 with low
						' = -3 sets low to -5, which keeps low ≤ high.
						If CDbl(value) < Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1).Item(col_num)) Then
							m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1).Item(col_num) = value
							help_array(row_num - 1, col_num) = value
						End If


					Case "SysPar_SP_EmergencySPressureDelay"

					Case "SysPar_SP_CurtPosEmergency"

					Case "SysPar_SP_LowSPAlarmMinV"
						Dim LowStaticPressureAlarmMinLevelMinVentVNumricMinMaxValueObject As NumricMinMaxValueObject = LowStaticPressureAlarmMinLevelMinVentVCheckValidation(TableDataBeforeChange, m_objConfigurator.GetConfiguration(ConfigurationType.Program).FirstTunnelLevel, value)
						Dim LowStaticPressureAlarmMinLevelMinVentVMaxValue As Single = LowStaticPressureAlarmMinLevelMinVentVNumricMinMaxValueObject.MaxValue
						Dim LowStaticPressureAlarmMinLevelMinVentVValueMinvalue As Single = LowStaticPressureAlarmMinLevelMinVentVNumricMinMaxValueObject.MinValue

					Case "SysPar_SP_LowSPAlarmTun"
						Dim LowStaticPressureAlarmMinLevelTunnelNumricMinMaxValueObject As NumricMinMaxValueObject = GetLowStaticPressureAlarmMinLevelTunnelBoundaries(m_objConfigurator.GetConfiguration(ConfigurationType.Program).FirstTunnelLevel, TableDataBeforeChange)
						Dim LowStaticPressureAlarmMinLevelTunnelMaxValue As Single = LowStaticPressureAlarmMinLevelTunnelNumricMinMaxValueObject.MaxValue
						Dim LowStaticPressureAlarmMinLevelTunnelMinvalue As Single = LowStaticPressureAlarmMinLevelTunnelNumricMinMaxValueObject.MinValue

					Case "SysPar_SP_TimeToProduceSPressure", "SysPar_SP_AtticAdvOpenTime"

					' These fields are stored as entered and return early, skipping the shared
					' update at the end.
					Case "SysPar_SP_SPressureTunnel", "SysPar_SP_TransitionalTunnel", "SysPar_SP_MinVentUse"
						If help_array IsNot Nothing Then
							help_array(row_num, col_num) = value
						End If
						m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

						Return m_objCheckValidationResult

				End Select

			Else

				Select Case firstColumn
					Case "SysPar_SP_WindGustTime"

					Case "SysPar_SP_LowInTemp"

					Case "SysPar_SP_HighInTemp"

					Case "SysPar_SP_EmergencySPressureDelay"

					Case "SysPar_SP_CurtPosEmergency"
						'Check validation on this cell when lowAmbVentMinVNumricMinMaxValueObject cell change.
						Dim CurtPosEmergPres As Single = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1).Item(col_num)

					Case "SysPar_SP_LowSPAlarmTun"

					Case "SysPressure_STD_MinTunLevel"
						If Convert.ToInt32(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num)) > Convert.ToInt32(value) Then
							m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = value
							m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
							help_array(row_num + 1, col_num) = value
							help_array(row_num, col_num) = value

						Else
							m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
							help_array(row_num, col_num) = value

						End If
						Return m_objCheckValidationResult

					Case "SysPar_SP_SPressureTunnel", "SysPar_SP_TransitionalTunnel", "SysPar_SP_MinVentUse",
						"SysPar_SP_LowSPAlarmMinV", "SysPar_SP_TimeToProduceSPressure",
						 "SysPressure_STD_TRStartFan"

						If help_array IsNot Nothing Then
							help_array(row_num, col_num) = value
						End If
						m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

				End Select
			End If

			' Every case that did not return early ends here. The entered value is stored both in
			' help_array and in the changes table.
			If help_array IsNot Nothing Then
				help_array(row_num, col_num) = value
			End If
			m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

			Return m_objCheckValidationResult
		End If

		Return m_objCheckValidationResult
	End Function

	''' <summary>
	''' Function returns the min and max values that can be insert into 
	''' PressureLowIncomingTemp cell of the table.
	''' </summary>
	''' <param name="dt_table">The table contain the MDT values.</param>
	''' <returns>NumricMinMaxValueObject object which include the min/max value and a message if needed.</returns>
	''' <remarks></remarks>
	Private Function GetPressureLowIncomingTempBoundaries(ByVal dt_table As DataTable) As NumricMinMaxValueObject
		' The low incoming temperature ranges from DiffToView(-27.8) up to the current HighInTemp
		' value, so it cannot exceed the high one. A missing HighInTemp row throws.
		Dim objNumricMinMaxValue As New NumricMinMaxValueObject With {.MinValue = Convert.ToSingle(DiffToView(-27.8)) 'Default min value
															   }

		'Search for the HighInTemp field in the data table which contain the MDT values.
		Dim SearchString As String = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_SP_HighInTemp")
		Dim dr As DataRow = dt_table.Select(SearchString).FirstOrDefault()

		'If the HighInTemp field can not be found throw an exception
		If dr Is Nothing Then Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_SP_HighInTemp field in the data table.")

		'Set the max value as the value of HighInTemp
		objNumricMinMaxValue.MaxValue = dr(1)

		Return objNumricMinMaxValue
	End Function

	''' <summary>
	''' Function returns the min and max values that can be insert into 
	''' PressureHighIncomingTemp cell of the table.
	''' </summary>
	''' <returns>NumricMinMaxValueObject object which include the min/max value and a message if needed.</returns>
	''' <remarks></remarks>
	Private Function GetPressureHighIncomingTempBoundaries() As NumricMinMaxValueObject
		'Return min and max values
		Return New NumricMinMaxValueObject With {.MinValue = Convert.ToSingle(DiffToView(-27.8)), ' Default min value
												  .MaxValue = DiffToView(0)} 'Max value
	End Function

	''' <summary>
	''' Function returns the min and max values that can be insert into 
	''' LowStaticPressureAlarmMinLevelMinVentV cell of the table.
	''' </summary>
	''' <param name="dt_table">The table contain the MDT values.</param>
	''' <returns>NumricMinMaxValueObject object which include the min/max value and a message if needed.</returns>
	''' <remarks></remarks>
	Private Function LowStaticPressureAlarmMinLevelMinVentVCheckValidation(ByVal dt_table As DataTable, ByVal FirstTunnelLevel As Integer, ByVal value As String) As NumricMinMaxValueObject
		Dim objNumricMinMaxValue As New NumricMinMaxValueObject

		Dim SearchString As String = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_SP_LowSPAlarmTun")
		Dim dr As DataRow = dt_table.Select(SearchString).FirstOrDefault


		' With a first tunnel level, the min-vent alarm may range from 0 up to the current tunnel
		' alarm value. Otherwise the range is 0 to 30.
		If FirstTunnelLevel > 0 Then

			'If LowSPAlarmTun can not be found in the data table throw an exception
			If dr Is Nothing Then Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_SP_LowSPAlarmTun field in the data table.")

			'Get the actual table and store the max value from the table in our object
			objNumricMinMaxValue.MaxValue = dr(1)


			'Set the min value
			objNumricMinMaxValue.MinValue = 0
		Else
			'Ensure that the value of LowStaticPressureAlarmTunnel is greater than 
			'the value of LowStaticPressureAlarmMinLevelMinVentV
			' if the current value in LowSPAlarmTun is lower than the value row - then set the value of LowSPAlarmTun to the value in the row.
			' this way LowSPAlarmTun will never be less than the value in the row
			'We update the value of LowSPAlarmTun in the cell here and then ValidationCheckWindow displays the correct value when form loads.
			If Convert.ToInt32(dr(1)) < Convert.ToInt32(value) Then
				Dim ind As Integer = dt_table.Rows.IndexOf(dr)
				m_objCheckValidationResult.CheckValidationChanges.Rows(ind).Item(1) = value
			End If


			objNumricMinMaxValue.MaxValue = 30  'Set the max value
			objNumricMinMaxValue.MinValue = 0

		End If
		Return objNumricMinMaxValue
	End Function


	''' <summary>
	''' Same ranges as LowStaticPressureAlarmMinLevelMinVentVCheckValidation, but the tunnel alarm
	''' value is never changed.
	''' </summary>
	Private Function GetLowStaticPressureAlarmMinLevelMinVentVBoundaries(ByVal dt_table As DataTable, ByVal FirstTunnelLevel As Integer) As NumricMinMaxValueObject
		Dim objNumricMinMaxValue As New NumricMinMaxValueObject

		If FirstTunnelLevel > 0 Then
			'Find the LowStaticPressureAlarmTunnel field in the data table which contain the MDT values.
			Dim SearchString As String = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_SP_LowSPAlarmTun")
			Dim dr As DataRow = dt_table.Select(SearchString).FirstOrDefault

			'If LowSPAlarmTun can not be found in the data table throw an exception
			If dr Is Nothing Then Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_SP_LowSPAlarmTun field in the data table.")

			'Get the actual table and store the max value from the table in our object
			objNumricMinMaxValue.MaxValue = dr(1)

			'Set the min value
			objNumricMinMaxValue.MinValue = 0

		Else
			objNumricMinMaxValue.MaxValue = 30  'Set the max value
			objNumricMinMaxValue.MinValue = 0

		End If
		Return objNumricMinMaxValue
	End Function


	''' <summary>
	''' The tunnel alarm ranges from FirstTunnelLevel to 30 when a first tunnel level is set.
	''' Otherwise it ranges from the current min-vent alarm value to 30, so the tunnel alarm cannot
	''' go below the min-vent alarm.
	''' </summary>
	Private Function GetLowStaticPressureAlarmMinLevelTunnelBoundaries(ByVal FirstTunnelLevel As Integer, ByVal dt_table As DataTable) As NumricMinMaxValueObject
		Dim objNumricMinMaxValue As New NumricMinMaxValueObject
		If FirstTunnelLevel > 0 Then
			objNumricMinMaxValue.MaxValue = 30  'Set the max value
			objNumricMinMaxValue.MinValue = FirstTunnelLevel 'Set the min value
		Else
			Dim SearchString As String = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_SP_LowSPAlarmMinV")
			Dim dr As DataRow = dt_table.Select(SearchString).FirstOrDefault

			'If LowSPAlarmMinV can not be found in the data table throw an exception
			If dr Is Nothing Then Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_SP_LowSPAlarmMinV field in the data table.")

			'Get the actual table and store the min value from the table in our object
			objNumricMinMaxValue.MinValue = dr(1)
			objNumricMinMaxValue.MaxValue = 30  'Set the max value 
		End If
		Return objNumricMinMaxValue
	End Function

	''' <summary>
	''' Function returns The secified string to show for user according the value from the struct Sys_StaticPressure.
	''' </summary>
	''' <returns>string message according the value from the struct Sys_StaticPressure.</returns>
	''' <remarks></remarks>
	Protected Overridable Function Get2ndPressureString() As String
		Dim msg As String = ""
		' 0 means none, 1 to 20 names a tunnel fan and 21 to 30 an exhaust fan, both using the raw
		' value as the number. For example, 25 gives
		' "LangKey_ParametersOnly_2||$DeviceGroup_ExhaustFan||25". Any other value returns an
		' empty string.
		Select Case m_structSysPressure.SecondPressureFan
			Case 0
				msg = "LangKey_NONE"
			Case 1 To 20
				msg = String.Format("LangKey_ParametersOnly_2" + "{0}$DeviceGroup_TunnelFan" + "{1}" + "{2}",
														 "||", "||", m_structSysPressure.SecondPressureFan)

			Case 21 To 30
				msg = String.Format("LangKey_ParametersOnly_2" + "{0}$DeviceGroup_ExhaustFan" + "{1}" + "{2}",
														 "||", "||", m_structSysPressure.SecondPressureFan)


		End Select

		Return msg
	End Function
End Class
