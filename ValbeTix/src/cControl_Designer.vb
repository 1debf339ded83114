' Acts as a controller that builds its menu from metadata files and fills the main screen with
' fixed literal values; the methods below never talk to a device. LoadControllerLayout must
' succeed first, because it sets the menu, the menu manager and the table metadata that
' CreateTableObject and CreateMenuFromTableObj rely on. CreateMainScreenObject must run before any
' main-screen refresh, since the sensor step reads chart data from the object it creates.
' ReadAndDisplayMainScreenData clears this controller's main-screen parameters, then writes alarm,
' status, sensor and relay values through the shared parameter manager, keyed by
' m_intControllerNumber, and finally pushes them to the grid. Tables are built as cDesignTable,
' and ReadTable reports success without reading anything.
Imports DalnoMex
Imports SolnoLio

Friend Class cControl_Designer
    Inherits EmptyController

    ''' <summary>
    ''' Returns True whenever no exception occurs, even when no version object could be created.
    ''' VersionObject is ByRef, so the caller receives the created object or Nothing. Only an
    ''' exception from creation or from CopyData yields False.
    ''' </summary>
    Public Overrides Function ReadVersion(ByRef VersionObject As Object) As Boolean
        Try
            VersionObject = CreateVersionCommandObjectByControllerType()
            If VersionObject IsNot Nothing Then
                ' The copy runs only on a real object, so a Nothing result skips it and still
                ' counts as success.
                VersionObject.CopyData(DataDirection.OutputData)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Holds the dashboard object made by CreateMainScreenObject. It is typed Object, so
    ''' ShowSensorsParametersValuesInMainScreen reads its chart properties late-bound; while it is
    ''' still Nothing, those reads throw inside that step's Try block.
    ''' </summary>
    Private m_objMain_Screen As Object
    ''' <summary>
    ''' The empty body replaces the base behaviour, so no main-screen table data is prepared here.
    ''' </summary>
    Friend Overrides Sub InitMainScreenTableData()

    End Sub
    Public Overrides Sub CreateMainScreenObject()
        m_objMain_Screen = New PlatinumPro.DashBoard
    End Sub
    Public Overrides Function LoadControllerLayout() As Boolean
        Try

            ' The design specifications come from the controller family and ventilation type in
            ' the current design settings and are handed to the parser below.
            Dim mDSS As New DesignSpecificationsHolder(config_set.DesignSet.ControllerTypeFamily, config_set.DesignSet.ControllerVentilationType)
            ' The parser reads its layout from the Metadata subfolder of the settings folder. The
            ' folder path is plain string concatenation, so the separator has to come from
            ' SettingFolder plus the literal shown here.
            m_objControllerLayout = New clsControllerLayoutParser(m_enumControllerType, config_set.DesignSet.ControllerMemoryVersion, config_set.DesignSet.ControllerMajorVersion, config_set.DesignSet.ControllerMinorVersion, config_set.DesignSet.ControllerLevelControl, New System.IO.DirectoryInfo(modConsts.SettingFolder & "Metadata\"), config_set.DesignSet.ControllerTypeName, MetadataType, Nothing, 0, mDSS)
            m_objMenu = m_objControllerLayout.ExportMenu

            ' An empty menu counts as a failure. Throwing here sends control to the same logging
            ' catch as any other error, so the caller just sees False.
            If (m_objMenu.SubMenus.Count = 0) Then
                Throw New Exception("Couldn't build menu for the controller")
            End If

            ' Table preferences are given the full metadata table here. CreateMenuFromTableObj
            ' later passes this initiator to each table it initialises.
            m_objTablesPreferencesInitiator.AllTablesMetadata = MDTTable

            If (m_objMenu IsNot Nothing) Then
                m_structControllerInfo.TheMenu = m_objMenu
            End If

            ' The menu manager is built from the parser's class definitions. CreateTableObject
            ' depends on it for command IDs and main class names, so tables can only be created
            ' after this line has run.
            m_objMenuManager = New clsMenuManager(m_objControllerLayout.ExportClassesDefinition)

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "LoadControllerLayout", m_intControllerNumber, 0, "Couldn't load controller menu layout for controller #" & m_intControllerNumber & ":" & ex.Message, 0, False, "", Nothing, RNBL_ERRORS_CODES.UNKNOWN_ERROR_CODE)
        End Try

        Return False
    End Function
    ''' <summary>
    ''' Each read builds a new info object. Every unit label is taken for the metric family,
    ''' whatever the design settings say.
    ''' </summary>
    Public Overrides ReadOnly Property ExtendedControllerInfo() As ExtandControllerInfo
        Get
            Dim objExtendedInfoObj = New ExtandControllerInfo With {
                    .strCapcityUnit = Utilities.LANG_KEY_CAPACITY_UNITS(enumUnitsFamily.Metric),
                    .strLengthUnit = Utilities.LANG_KEY_METRIC_NONE_METRIC(enumUnitsFamily.Metric),
                    .strPressureUnit = Utilities.LANG_KEY_PRESSURE_UNIT(enumUnitsFamily.Metric),
                    .strTemperatureUnit = Utilities.LANG_KEY_TEMP_UNITS(enumUnitsFamily.Metric),
                    .strWeightUnit = Utilities.LANG_KEY_WEIGHT_UNIT(enumUnitsFamily.Metric),
                    .strVolumeUnit = Utilities.LANG_KEY_VOLUME_UNIT(enumUnitsFamily.Metric)
                }
            Return objExtendedInfoObj
        End Get
    End Property
    ''' <summary>
    ''' The order matters. The reset clears this controller's values first, and each Show step then
    ''' overwrites keys, so a key written by more than one step keeps its last value. The grid load
    ''' runs last and sees the final set. The status, sensor, relay and light steps catch their own
    ''' exceptions. Only failures in the reset, the alarm step, the grid load or the logger reach
    ''' the catch below and return PROCESS_FAILED.
    ''' </summary>
    Public Overrides Function ReadAndDisplayMainScreenData(ByVal TableObj As cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        Try
            'reset and show controller IO
            Me.m_objMainScreenParametersManager.ResetAllParametersValues(m_intControllerNumber)

            ' This step has no Try block of its own, so an exception here skips every later step.
            ShowAlarmAndEmptyHouseStatusInMainScreen()

            ShowStatusParametersValuesInMainScreen()


            ShowSensorsParametersValuesInMainScreen()

            ShowRelaysParametersValuesInMainScreen()

            LoadMainScreenParametersToGrid(TableObj, SelectedLanguage)

            Utilities.WriteLoggerFile("cController_PlatinumPro", "ReadAndDisplayMainScreenData", , , "END", , config_set.DebugSet.LogMainScreenThread)

            Return MainScreenTableReadProcessStates.TABLERELOADED_COMPLETE

        Catch ex As Exception
            ' The full exception text is logged before the failure state is returned.
            Utilities.WriteErrorToFile("PlatinumPro", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, ex.ToString)

            Return MainScreenTableReadProcessStates.PROCESS_FAILED
        End Try
    End Function
    ''' <summary>
    ''' The lookup relies on m_objMenuManager, which LoadControllerLayout creates. If that has not
    ''' run, this call fails on a Nothing manager.
    ''' </summary>
    Protected Overrides Function CreateTableObject(ByVal MenuID As Integer) As cTable
        Return New cDesignTable(MenuID, m_objMenuManager.GetCommandID(MenuID), m_objMenuManager.MenuMainClassName(MenuID))
    End Function
    ''' <summary>
    ''' A Nothing table returns False without touching any state. Otherwise the requested key name
    ''' is copied into the multi-language name before PrepareToShowTable runs, so that step sees the
    ''' key as the display name. The table is then initialised with the shared preferences initiator
    ''' and the related-object list.
    ''' </summary>
    Protected Overrides Function CreateMenuFromTableObj(ByRef TableObj As cTable, ByVal MenuID As Integer) As Boolean
        If TableObj Is Nothing Then
            Return False
        End If

        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName
        PrepareToShowTable()

        TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        Return True
    End Function
    ''' <summary>
    ''' Always reports success and leaves the table unchanged.
    ''' </summary>
    Public Overrides Function ReadTable(ByVal TableObj As cTable) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The base controller is built with Nothing. The preferences initiator is created here because
    ''' LoadControllerLayout assigns metadata to it, and it would be Nothing otherwise. The
    ''' signature flag is switched off for this controller.
    ''' </summary>
    Public Sub New()
        MyBase.New(Nothing)
        m_objTablesPreferencesInitiator = New TablesPreferencesInitiator(Nothing)
        m_boolSupportSignatureBL = False
    End Sub

    Protected Sub ShowAlarmAndEmptyHouseStatusInMainScreen()
        ' Writes the literal text "EmptyHouse" under the CAPACITY key.
        Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CAPACITY, "EmptyHouse", m_intControllerNumber)
    End Sub
    ''' <summary>
    ''' Besides writing display values, this step sets several controller fields: growth day 1, set
    ''' temperature 11, target pressure 0.11 and flock number 1. Any exception is logged, and the
    ''' remaining assignments in this block are skipped.
    ''' </summary>
    Protected Sub ShowStatusParametersValuesInMainScreen()

        Try

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CONTROL_MODE, 1, m_intControllerNumber)

            Me.m_intGrowthDay = 1


            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.GrowthTime, "11:11", m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.MasterKeyIsOn, "On", m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.PID_FeedBack_Mode, "Fake House", m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Stage_Vent_ModeStep, "Fake Ventilation", m_intControllerNumber)


            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CurrentVentMinOutput, 11, m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CurrentVentMaxOutput, 11, m_intControllerNumber)
            m_intControllerCurrentSetTemperature = 11
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CurrentBreedTempAdjusted, 10, m_intControllerNumber)

            m_floatTargetPressure = 0.11
            ' The sensor step runs later and writes 0 to this same key, so after a full refresh
            ' this key holds 0, not 0.11.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CurrentPressureAdjusted, 0.11, m_intControllerNumber)
            ' The four status flags are written mid-sequence, inside this Try block, so a failure
            ' there is logged under this method's name.
            ParseMainScreenStatusFlags()
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.PrimeTempDisplay, "Off", m_intControllerNumber)

            m_intFlockNumber = 1
        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "ShowStatusParametersValuesInMainScreen", m_intControllerNumber, 0, ex.ToString)


        End Try

    End Sub
    ''' <summary>
    ''' Writes zero, text or fixed values for each sensor key. The catch is empty, so an exception
    ''' ends the remaining writes of this step with nothing logged, and the overall refresh still
    ''' reports complete.
    ''' </summary>
    Protected Sub ShowSensorsParametersValuesInMainScreen()
        Try
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.EstimatedBL, "0", m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.MainValue, "0", m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.ChannelT_BL_MainValue, "0", m_intControllerNumber)
            ' Control_States is written again below with the number 0. The later write is the one
            ' left after this step.
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Control_States, "0", m_intControllerNumber)

            UpdateTemperatureSensorsValue()

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.WeightSensor, 11111, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.WeightSensorID, 50, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.FeederMotor, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TotalDailyFeed, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Count_SetString, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.AutoCalibrationImpulse, "N/A", m_intControllerNumber)

            ' These two chart values come late-bound from the dashboard object. They need
            ' CreateMainScreenObject to have run and the object to expose these exact property
            ' names; otherwise the rest of this step is skipped.
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.BodyWeight, m_objMain_Screen.WeightDataForLast10Days, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Data_Last_24_Hours, m_objMain_Screen.TemeratureDataForLast24Hours, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CurrentSystemHumidity_Test, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CurrentFanWatt_WeightSensorB1, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.FeederTemp, 0, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.ProbesGroup1, 0, m_intControllerNumber)
            UpdateFeedersValue()
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CurrentFanSpeed, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutsideTemperature, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CurrentPressureAdjusted, 0, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Control_States, 0, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Analog_Output_Channel_Set, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.WSC, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.DailyWaterConsumption, 0, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.AirIn, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.AirOut, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Ammonia, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutsideHumidity, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.StaticPressure, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.FalseFlash, "---", m_intControllerNumber)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Relay keys are cleared to 0. The controller type decides which extra keys are written, and
    ''' any exception is logged under this method's name.
    ''' </summary>
    Protected Sub ShowRelaysParametersValuesInMainScreen()
        Try

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay1, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay2, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay3, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay4, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay5, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay6, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay7, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay9, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay10, 0, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay16, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay17, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay18, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay19, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay20, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay21, 0, m_intControllerNumber)

            ' Relays 22, 23, 25 and 26 are cleared for every controller type except PP04PLUS.
            If (m_enumControllerType <> DalnoMex.ControllerType.PP04PLUS) Then
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay22, 0, m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay23, 0, m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay25, 0, m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay26, 0, m_intControllerNumber)

            End If

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay27, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay28, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Water_Heater_Pump, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay30, 0, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OutputRelay29, 0, m_intControllerNumber)

            ' For PP04PLUS only, the loop clears twelve consecutive keys starting at RELAY1. With
            ' sedoraRelay 1 the key is RELAY1; with 12 it is RELAY1 + 11. This relies on those
            ' enum members being consecutive.
            If (m_enumControllerType = DalnoMex.ControllerType.PP04PLUS) Then
                For sedoraRelay As Int16 = 1 To 12
                    Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RELAY1 + sedoraRelay - 1, 0, m_intControllerNumber)
                Next
            End If


            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.LightTimeHours, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.LightTimeMinutes, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.LightTimeSeconds, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.LightTimeChannel, 0, m_intControllerNumber)


            ' Light indications are cleared through a helper with its own Try block, so a failure
            ' there does not stop the nebulizer and cooling-fan writes that follow.
            SetLightsDisplayStatusesOnMainScreen()

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Nebulizer_Timer_1_Indication, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Nebulizer_Timer_2_Indication, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Nebulizer_Timer_3_Indication, 0, m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling_Fan_Step_Indication_A, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling_Fan_Step_Indication_B, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling_Fan_Step_Indication_C, 0, m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling_Fan_Step_Indication_D, 0, m_intControllerNumber)

        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "ShowRelaysParametersValuesInMainScreen", m_intControllerNumber, 0, ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Writes "0" to four status flag keys. It has no Try block, so it depends on the caller's
    ''' handler.
    ''' </summary>
    Protected Sub ParseMainScreenStatusFlags()

        Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling_Status, "0", m_intControllerNumber)
        Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.PressureOverridState, "0", m_intControllerNumber)
        Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.BinaryOverridState, "0", m_intControllerNumber)
        Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.SpeedMode, "0", m_intControllerNumber)

    End Sub

    ''' <summary>
    ''' Clears six temperature sensor keys to "0". The dictionary maps indices in reverse: index 1
    ''' maps to TemperatureSensor1 + 5, and index 6 maps to TemperatureSensor1. Every mapped key
    ''' gets the same value, so the iteration order does not change the result. The key arithmetic
    ''' assumes the six enum members are consecutive.
    ''' </summary>
    Private Sub UpdateTemperatureSensorsValue()
        Dim intSensorNumber As Integer
        Dim eParameterKey As MainScreenParametersKeys
        Dim dicTemperatureSensorsKeys As New Dictionary(Of Integer, MainScreenParametersKeys)
        Dim intTemperatureSensorIndex As Integer = 1
        Const TEMPERATURE_SENSORS_NUMBER As Integer = 6

        ' The loop starts at TemperatureSensor1 + 5 and counts down to TemperatureSensor1, adding
        ' one entry per pass, six in total.
        For eParameterKey = MainScreenParametersKeys.TemperatureSensor1 + TEMPERATURE_SENSORS_NUMBER - 1 To MainScreenParametersKeys.TemperatureSensor1 Step -1
            dicTemperatureSensorsKeys.Add(intTemperatureSensorIndex, eParameterKey)


            intTemperatureSensorIndex += 1
        Next

        For Each intSensorNumber In dicTemperatureSensorsKeys.Keys
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(dicTemperatureSensorsKeys(intSensorNumber), "0", m_intControllerNumber)

        Next
        ' The dictionary is handed to the shared dispose helper once all six keys have been
        ' written.
        Utilities.DisposeObject(dicTemperatureSensorsKeys)
    End Sub

    ''' <summary>
    ''' Clears four light keys, from Lights_Controller_E_1 to Lights_Controller_E_1 + 3, using
    ''' intMainIndexID as an offset that runs from 0 to 3. The log entry uses a different method
    ''' name from this sub's own.
    ''' </summary>
    Private Sub SetLightsDisplayStatusesOnMainScreen()
        Dim intlightIndex, intMainIndexID As Int16
        intMainIndexID = 0
        Try

            For intlightIndex = 1 To 4
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Lights_Controller_E_1 + intMainIndexID, 0, m_intControllerNumber)
                intMainIndexID += 1
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "set_main_screen_lights_display", m_intControllerNumber, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clears eight feeder keys. intFeederIndex 1 gives Feeder_On_Off_Weight_SensorA_1, and 8 gives
    ''' that key + 7. There is no Try block, so an exception goes to the sensor step's empty catch.
    ''' </summary>
    Private Sub UpdateFeedersValue()
        Dim intFeederIndex As Int16
        For intFeederIndex = 1 To 8
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Feeder_On_Off_Weight_SensorA_1 + intFeederIndex - 1, 0, m_intControllerNumber)
        Next

    End Sub
End Class
