' Fills one shared table-preferences initiator with the controller's identity, its configured
' units, its installation data and its device groups, then hands that initiator to each table
' object as the table is opened. InitTablePreferencesBasicData sets the identity and the
' callbacks. InitiateTablePreferences refreshes the units and installation values from
' m_objProgramConfigData and does nothing while that object is Nothing. CreateMenuFromTableObj and
' SetReferenceToHistoryCommand set m_boolRequestForHistoryTable, which ReadTable then checks to
' choose between the history database manager and MyBase.ReadTable. Device-group queries are
' passed through to m_objDevicesGroupsManager.
Imports DalnoMex
Imports SolnoLio
Partial Class cControl_PlatinumPro
	Inherits BasePlatinumController

	''' <summary>
	''' Sets the values that describe the controller itself, without reading the program
	''' configuration, so this can run before any configuration has been loaded.
	''' </summary>
	Public Overrides Sub InitTablePreferencesBasicData()

		m_objTablesPreferencesInitiator.IsBigEndian = _IsBigEndian
		m_objTablesPreferencesInitiator.DeviceID = m_intControllerNumber
		m_objTablesPreferencesInitiator.platinumtype = m_enumControllerType
		'checked app version or get from controller version?
		m_objTablesPreferencesInitiator.MemoryVersion = m_intControllerMemoryVersion
		m_objTablesPreferencesInitiator.DataForGUI = m_dsDataForGUI
		m_objTablesPreferencesInitiator.TableContainerAssemblyName = TablesAssemblyName()

		m_objTablesPreferencesInitiator.RelatedTablesObjectNames = m_listStrRelatedTablesObjectNames

		m_objTablesPreferencesInitiator.FuncCreateReferenceToTableObject = m_objFuncCreateReferenceToTableObject
		' GetTableSizeAndVersion is reached through a cast to TablesPreferencesInitiator, so CType
		' throws InvalidCastException if the initiator is some other type.
		CType(m_objTablesPreferencesInitiator, TablesPreferencesInitiator).GetTableSizeAndVersion = AddressOf GetTableSizeAndVersion
		m_objTablesPreferencesInitiator.AllTablesMetadata = MDTTable

	End Sub

	''' <summary>
	''' Any exception from the two setters is logged and swallowed, so a failure inside
	''' SetTableUnitsSetting leaves SetTableInstallSetting unrun for this call.
	''' </summary>
	Public Overrides Sub InitiateTablePreferences()
		Try

			If m_objProgramConfigData Is Nothing Then
				Exit Sub
			End If

			SetTableUnitsSetting()
			SetTableInstallSetting()
		Catch ex As Exception
			Utilities.WriteErrorToFile("PlatinumPro", "InitiateTablePreferences", m_intControllerNumber, 0, ex.ToString(), 0, False, "", Nothing, Nothing, Nothing)

		End Try
	End Sub
	''' <summary>
	''' Updates Table Relevant Units data 
	''' </summary>
	Private Sub SetTableUnitsSetting()

		Try
			' Units are copied only while the default-units flag is False; once it is True, the
			' units already held by the initiator are kept.
			If m_boolIsDefaultUnitsWasInitialized = False Then
				m_objTablesPreferencesInitiator.CapacityUnit = m_objProgramConfigData.CapacityUnit
				m_objTablesPreferencesInitiator.LengthUnit = m_objProgramConfigData.LengthUnit
				m_objTablesPreferencesInitiator.PressureUnit = m_objProgramConfigData.PressureUnit
				m_objTablesPreferencesInitiator.TemperatureUnit = m_objProgramConfigData.TemperatureUnit
				m_objTablesPreferencesInitiator.WeightUnit = m_objProgramConfigData.WeightUnit
				m_objTablesPreferencesInitiator.ZeroPressure = m_objProgramConfigData.ZeroPressure
				m_objTablesPreferencesInitiator.SpeedUnit = m_objProgramConfigData.SpeedUnit
			End If
		Catch ex As Exception
			Utilities.WriteErrorToFile("PlatinumPro", "SetTableUnitsSetting", m_intControllerNumber, 0, "m_objProgramConfigData is nothing!" & vbCrLf & ex.ToString(), 0, False, "", Nothing, Nothing, Nothing)
		End Try
		' From here on the code sits outside the Try, so an exception passes up to
		' InitiateTablePreferences and skips the install settings.
		m_objTablesPreferencesInitiator.VentMode = m_objProgramConfigData.VentMode

		m_objTablesPreferencesInitiator.CurrentUserPassword = PasswordLevel

		m_objTablesPreferencesInitiator.GrowthDay = m_intGrowthDay
		m_objTablesPreferencesInitiator.RainUnit = _RainUnit
		m_objTablesPreferencesInitiator.RelayStatus = _RelaysStatus

		m_objTablesPreferencesInitiator.TargetPressure = m_floatTargetPressure

		' Memory-version gates: version 24 sets HeatMode, HeatCycle, ScaleModeBro and
		' CurveSelectorBre but not ScaleMode, while version 10 sets only ScaleMode.
		If m_intControllerMemoryVersion >= 11 Then
			m_objTablesPreferencesInitiator.HeatMode = m_objProgramConfigData.HeatMode
			m_objTablesPreferencesInitiator.HeatCycle = m_objProgramConfigData.HeatCycle
		End If
		If m_intControllerMemoryVersion >= 24 Then
			m_objTablesPreferencesInitiator.ScaleModeBro = m_objProgramConfigData.ScaleModeBro
			m_objTablesPreferencesInitiator.CurveSelectorBre = m_objProgramConfigData.CurveSelectorBre
		Else
			m_objTablesPreferencesInitiator.ScaleMode = m_objProgramConfigData.ScaleMode
		End If

		If m_intControllerMemoryVersion >= 27 Then
			m_objTablesPreferencesInitiator.ThiMode = m_objProgramConfigData.ThiMode
			m_objTablesPreferencesInitiator.AsBroBre = m_objProgramConfigData.AsBroBre
		End If
		' The EventManagerObj read has its own Try, so a failure there is logged without losing
		' the values set above.
		Try
			m_objTablesPreferencesInitiator.EventManager = EventManagerObj
		Catch ex As Exception
			Utilities.WriteErrorToFile("PlatinumPro", "SetTableUnitsSetting", m_intControllerNumber, 0, ex.ToString(), 0, False, "", Nothing, Nothing, Nothing)
		End Try

	End Sub


	Private Sub SetTableInstallSetting()
		m_objTablesPreferencesInitiator.AnalogOutputs = m_arrayObjAnalogOutput.ToArray
		m_objTablesPreferencesInitiator.FeedInventory = m_arraySngTotalFeedInventory
		m_objTablesPreferencesInitiator.NofAnalogInputCards = _NumberOfAnalogInputCards
		m_objTablesPreferencesInitiator.PlatinumVersion301AndUp = True
		m_objTablesPreferencesInitiator.PressureCardFailed = m_enumPressureCardFailed
		m_objTablesPreferencesInitiator.SetTemperature = m_intControllerCurrentSetTemperature
		m_objTablesPreferencesInitiator.TableCaption = Nothing
		m_objTablesPreferencesInitiator.TemperatureSensors = m_listIntTemperatureSensorsRead
		m_objTablesPreferencesInitiator.ArmControllerType = m_boolArmControllerType

		m_objTablesPreferencesInitiator.MinimumVentilation = m_objProgramConfigData.MinimumVentilation
		m_objTablesPreferencesInitiator.NaturalVentilation = m_objProgramConfigData.NaturalVentilation
		m_objTablesPreferencesInitiator.TunnelVentilation = m_objProgramConfigData.TunnelVentilation

		m_objTablesPreferencesInitiator.GrowingZone = m_objProgramConfigData.GrowingZone

		m_objTablesPreferencesInitiator.LevelControl = m_objProgramConfigData.LevelControl

		' The silo count is the largest device count that the manager reports for the "Silo"
		' group.
		m_objTablesPreferencesInitiator.NumberOfSilos = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", Nothing)

		m_objTablesPreferencesInitiator.FeedCycleInCycle = m_objProgramConfigData.FeedCycleInCycle

		m_objTablesPreferencesInitiator.ZoneInletOpMode = m_objProgramConfigData.ZoneInletOpMode

		m_objTablesPreferencesInitiator.FeedScaleFlag = m_objProgramConfigData.FeedScaleFlag

		m_objTablesPreferencesInitiator.DevicesGroupsManager = m_objDevicesGroupsManager
		m_objTablesPreferencesInitiator.ControllerFamilyType = ControllerFamilyType
		m_objTablesPreferencesInitiator.ControllerMemoryVersion = ControllerInfo.ControllerMemoryVersion
		If ControllerInfo.ControllerMemoryVersion >= 5 Then
			m_objTablesPreferencesInitiator.ByWeightCurvePoint = m_objProgramConfigData.CurvePoint
		End If

		If ControllerInfo.ControllerMemoryVersion >= 18 Then
			m_objTablesPreferencesInitiator.FeedScaleFlag = m_objProgramConfigData.FeedScaleFlag
		End If
		If ControllerInfo.ControllerMemoryVersion >= 20 Then
			m_objTablesPreferencesInitiator.WindChillFlag = m_objProgramConfigData.WindChillFlag
			m_objTablesPreferencesInitiator.FeedAreaFlag = m_objProgramConfigData.FeedAreaFlag
		End If
		If ControllerInfo.ControllerMemoryVersion >= 22 Then
			m_objTablesPreferencesInitiator.AdvanceFeed = m_objProgramConfigData.AdvanceFeed
		End If
		If ControllerInfo.ControllerMemoryVersion >= 27 Then
			m_objTablesPreferencesInitiator.ThiMode = m_objProgramConfigData.ThiMode
			m_objTablesPreferencesInitiator.AsBroBre = m_objProgramConfigData.AsBroBre
		End If

		' From version 24, the breeder-curve controller types get only CurveSelectorBre and every
		' other type gets ScaleModeBro, CurveSelector and CurveSelectorBre; below 24, ScaleMode
		' and CurveSelector are set.
		If ControllerInfo.ControllerMemoryVersion >= 24 Then

			Select Case m_enumControllerType

				Case ControllerType.Plat_Pro_With_BreederCurves, ControllerType.Plat_Pro_Above_330_With_BreederCurves, ControllerType.Plat_Pro_Evap_With_BreederCurves,
							ControllerType.Plat_Pro_Evap_Above_330_With_BreederCurves, ControllerType.Plat_Pro_Simple_With_BreederCurves, ControllerType.Plat_Pro_Above_330_Simple_With_BreederCurves, ControllerType.Plat_Pro_Evap_Simple_With_BreederCurves,
							ControllerType.Plat_Pro_Evap_Above_330_Simple_With_BreederCurves

					m_objTablesPreferencesInitiator.CurveSelectorBre = m_objProgramConfigData.CurveSelectorBre

				Case Else
					m_objTablesPreferencesInitiator.ScaleModeBro = m_objProgramConfigData.ScaleModeBro
					m_objTablesPreferencesInitiator.CurveSelector = m_objProgramConfigData.CurveSelector
					m_objTablesPreferencesInitiator.CurveSelectorBre = m_objProgramConfigData.CurveSelectorBre
			End Select
		Else
			m_objTablesPreferencesInitiator.ScaleMode = m_objProgramConfigData.ScaleMode
			m_objTablesPreferencesInitiator.CurveSelector = m_objProgramConfigData.CurveSelector
		End If

		m_objTablesPreferencesInitiator.Configurator = m_objConfigurator

		m_objTablesPreferencesInitiator.VentAndCurtainTableCanOpen = m_boolVentAndCurtainTableCanOpen
	End Sub
	''' <summary>
	''' Create Menu from table Object
	''' </summary>
	Protected Overrides Function CreateMenuFromTableObj(ByRef TableObj As cTable, ByVal MenuID As Integer) As Boolean
		' The previous related-object list is disposed first, even when TableObj is Nothing and
		' the function returns False.
		Utilities.DisposeObject(Me._TableRelatedObjectList)

		If TableObj Is Nothing Then
			Return False
		End If

		' The flag is cleared so that a history request left over from an earlier table does not
		' send this table to the history database.
		m_boolRequestForHistoryTable = False
		m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName
		TableObj.InitializeTable(m_objTablesPreferencesInitiator, Me._TableRelatedObjectList)
		PrepareToShowTable()
		' The history path needs both a history table and an existing history manager; the manager
		' gets the table, and a later ReadTable call then loads from it.
		If TableObj.IsHistoryTable And Not IsNothing(m_objHistoryDBManager) Then
			Utilities.WriteLoggerFile("cControl_PlatinumPro", "CreateMenuFromTableObj", m_intControllerNumber, MenuID, String.Format("Request for history table {0} menuID: {1}   ", m_strRequestedTableKeyName, MenuID), 0, True, False, "", False, False, "", True)
			m_objHistoryDBManager.SetTable(TableObj, TableObj.TableName, TableObj.TableName)
			m_boolRequestForHistoryTable = True
			If m_strRequestedTableKeyName = "HistoryAlarms" Then
				' For HistoryAlarms a fresh cNetAlarm replaces m_objControllerAlarms before
				' reading starts.
				m_objControllerAlarms = New cNetAlarm
			End If
			' A table flagged IsHistoryTable must also be a cHistoryTable, or this cast throws.
			CType(TableObj, cHistoryTable).StartReadProcess()
			CType(TableObj, cHistoryTable).LogReadHistory = m_boolLogReadHistory
		End If
		Return True
	End Function
	''' <summary>
	''' Connected to Update History table or any other thread 
	''' </summary>
	Public Overrides Function ReadTable(TableObj As cTable) As Boolean

		' The history branch runs only after a history request has set the flag, and only for a
		' history table with a history manager present; in every other case the base read is used.
		If (m_boolRequestForHistoryTable AndAlso TableObj.IsHistoryTable) And Not IsNothing(m_objHistoryDBManager) Then

			m_objHistoryDBManager.LoadHistoryTable()
			If m_objHistoryDBManager.ErrorExist Then
				' Only the last entry in the manager's error list is kept as m_strLastTableError.
				m_strLastTableError = m_objHistoryDBManager.Errors(m_objHistoryDBManager.Errors.Count - 1).ErrorDescription
				Return False
			Else
				Return True
			End If
		End If
		Return MyBase.ReadTable(TableObj)

	End Function
	''' <summary>
	''' Called by the user to open history table that called again (not generally from log) donlt know if needed.
	''' </summary>
	Public Overrides Sub SetReferenceToHistoryCommand(ByRef _TableObj As cTable, ByRef RequestedTableKey As String)
		' Setting the flag here makes the next ReadTable call for this table go through the
		' history manager.
		m_boolRequestForHistoryTable = True
		' RequestedTableKey is ByRef, so clearing it here clears the caller's variable whenever a
		' table object is supplied.
		If _TableObj IsNot Nothing Then
			RequestedTableKey = ""
		End If
		' The cast assumes a cHistoryTable; a Nothing table or a table of another type makes it
		' fail.
		CType(_TableObj, cHistoryTable).StartReadProcess()
		CType(_TableObj, cHistoryTable).LogReadHistory = m_boolLogReadHistory
		InitializeRequestedTableObject(_TableObj, m_strRequestedTableMultiLanguageName)

		PrepareToShowTable()

	End Sub

	''' <summary>
	''' when closing realy realy or EXIT save to device definition file, temp to avoid every few seconds
	''' </summary>
	Public Overrides Sub SaveDevicesDefintion()

		' The check is made on the definition object, but the save itself goes through the
		' devices-groups manager.
		If m_objDevicesGroupsDefinition IsNot Nothing Then

			m_objDevicesGroupsManager.SaveDeviceDefinition()

		End If

	End Sub

	Protected Overrides Function IsDeviceConnectedByMainScreenParameter(ByVal DeviceGroupName As String, ByVal MainScreenParamter As MainScreenParametersKeys, Optional ByVal _TypeOfIO As TypeOfIO = TypeOfIO.DIGITAL, Optional ByVal _DeviceNumber As Short = -1) As Boolean
		' The device number comes from whatever Utilities.GetNumberFromString extracts from the
		' enum member's name. An explicit _DeviceNumber overrides it only when it is positive, so
		' the default of -1 and also 0 keep the parsed value: for example, with _DeviceNumber 5
		' device 5 is checked whatever number the key holds.
		Dim deviceNumberFromKey As Short = Utilities.GetNumberFromString(MainScreenParamter.ToString())
		If _DeviceNumber > 0 Then
			deviceNumberFromKey = _DeviceNumber
		End If
		Return m_objDevicesGroupsManager.IsDeviceConnected(DeviceGroupName, deviceNumberFromKey, _TypeOfIO)

	End Function
	Protected Overrides Function GetTotalInstalledDevicesForGroup(ByVal DeviceGroupName As String, Optional ByVal _TypeOfIO As TypeOfIO = TypeOfIO.DIGITAL) As Integer

		' The count is returned only when at least one device in the group is connected and the
		' count is numeric; otherwise the result is 0. The manager is asked for the count twice.
		If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(DeviceGroupName, _TypeOfIO) AndAlso
				IsNumeric(m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupName, _TypeOfIO)) Then
			Return m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupName, _TypeOfIO)
		Else
			Return 0
		End If

	End Function

	''' <summary>
	''' Turns an order position within the group into the connected device's number, as reported by
	''' the manager.
	''' </summary>
	Protected Overrides Function GetConnectedDeviceNumber(ByVal DeviceGroupName As String, ByVal OrderNumber As Short) As Integer
		Return m_objDevicesGroupsManager.ConnectedDeviceNumber(DeviceGroupName, OrderNumber)
	End Function

End Class
