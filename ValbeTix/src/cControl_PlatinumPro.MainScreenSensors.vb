' Copies sensor and status readings from the controller's main-screen data objects into the
' main-screen parameters manager. Each value goes under a MainScreenParametersKeys entry and is
' tagged with the controller number. ShowSensorsParametersValuesInMainScreen is the full refresh.
' It calls UpdateTemperatureSensorsValue, which also sets AmmoniaLevel, and UpdateFeedersValue for
' the silos, and ParseMainScreenStatusFlags writes the status flags.
' ShowSensorsParametersValuesInFastMainScreen refreshes a smaller set, mostly from
' m_objFastMain_Screen. Which keys get written depends on the memory version in
' m_objTablesPreferencesInitiator and on m_enumControllerType. The members AmmoniaLevel,
' Ammonia_Treatment, m_floatTargetPressure, m_arraySngTotalFeedInventory and m_boolIs_THI are set
' here as side effects.
Imports DalnoMex
Imports PlatinumPro

Partial Friend Class cControl_PlatinumPro
    Inherits BasePlatinumController


#Region " Screens Texts Loop "

    ''' <summary>
    ''' Full refresh of the main screen from m_objMain_Screen. SelectedLanguage is not read in the
    ''' body; language handling is left to the keys and values passed to the manager.
    ''' </summary>
    Protected Sub ShowSensorsParametersValuesInMainScreen(ByVal SelectedLanguage As Lang)
        ' The Catch only rethrows, so any exception from a getter or from the manager reaches the
        ' caller unchanged and stops the rest of the refresh.
        Try



            ' Every update carries m_intControllerNumber, so the manager can tell values from
            ' different controllers apart under the same key.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Average_Temperature, m_objMain_Screen.AvrageTemperature, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Outside_Temperature, m_objMain_Screen.OutsideTemperature, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Wind_Chill_Temperature, m_objMain_Screen.WindChildTemperature, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Emergincy_Temperature_1, m_objMain_Screen.EmergincyTemperature(0), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Emergincy_Temperature_2, m_objMain_Screen.EmergincyTemperature(1), m_intControllerNumber)

            ' StaticPressure gets a flag that is True when the pressure card is marked failed, the
            ' _ZeroPressure value and the "LangKey_Fail" key. The same key is written again
            ' further down with the zero pressure from m_objProgramConfigData.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Static_Pressure, m_objMain_Screen.StaticPressure(m_enumPressureCardFailed = YES_NO.YES, _ZeroPressure, "LangKey_Fail"), m_intControllerNumber)


            ' Must run before the ammonia status is built at the end of this method, because it is
            ' where AmmoniaLevel is read from the Ammonia device.
            UpdateTemperatureSensorsValue()

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Current_Birds_Count, m_objMain_Screen.CurrentBirdsCountInHouse, m_intControllerNumber)
            ' The stored livability is divided by 100 before display, e.g. 9850 becomes 98.5. In
            ' VB the "/" operator gives a Double even for integer operands.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Livability_Percents, m_objMain_Screen.BirdsLivability / 100, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Current_CFM_level, m_objMain_Screen.CurrentLevelCFM, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CFM_Percents, m_objMain_Screen.CFMPercentage, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Feed_Consumption, m_objMain_Screen.FeedConsumption, m_intControllerNumber)

            ' -1 marks a rate that is not available, and the NA language key is shown instead of a
            ' number.
            Dim intFeedConsumptionRate As Integer = m_objMain_Screen.FeedConsumptionRate
            If -1 = intFeedConsumptionRate Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Feed_Consumption_Rate, Utilities.LANG_KEY_NA, m_intControllerNumber)
            Else
                ' The raw rate is scaled by 1/10000 and shown with two decimals, e.g. 15678
                ' becomes 1.5678 and is displayed as "1.57".
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Feed_Consumption_Rate, String.Format("{0:0.00}", intFeedConsumptionRate / 10000), m_intControllerNumber)
            End If

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Weight_Data_for_Last_10_Days, m_objMain_Screen.WeightDataForLast10Days, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Data_for_Last_24_Hours, m_objMain_Screen.TemeratureDataForLast24Hours, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Daily_Water, m_objMain_Screen.DailyWater, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Daily_WaterFeedRate, m_objMain_Screen.Daily_WaterFeedRate, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.WOD_Pressure, m_objMain_Screen.Wod_Pressure, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Daily_Feed, m_objMain_Screen.DailyFeed, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Avrage_Weight, m_objMain_Screen.AvrageWeight, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Number_Of_Weights, m_objMain_Screen.NumberOfWeights, m_intControllerNumber)


            ' Writes the silo keys and fills m_arraySngTotalFeedInventory as a side effect.
            UpdateFeedersValue()

            ' DeviceValue takes a device-group name and a 1-based device number within that group.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2_ppm, m_objMain_Screen.DeviceValue("CO2", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Attic_Temperature, m_objMain_Screen.AtticTemperature, m_intControllerNumber)
            ' The numeric target pressure is kept in a member for the rest of the class, while the
            ' screen gets the string form.
            m_floatTargetPressure = m_objMain_Screen.Target_Pressure
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Target_Pressure, m_objMain_Screen.TargetPressureAsString, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Tunnel_Temperature, m_objMain_Screen.TunnelTemperature, m_intControllerNumber)
            ' Second write of Static_Pressure in this pass; this one uses the zero pressure from
            ' m_objProgramConfigData instead of _ZeroPressure.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Static_Pressure, m_objMain_Screen.StaticPressure(m_enumPressureCardFailed = YES_NO.YES, m_objProgramConfigData.ZeroPressure, "LangKey_Fail"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Circuit_Breaker, m_objMain_Screen.DeviceValue("CircuitBreaker", 1), m_intControllerNumber)

            ' The two inside humidity sensors are shown one by one, and Inside_Humidity below
            ' shows their average as reported by Humidity_avg.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Humidity_1, m_objMain_Screen.DeviceValue("HumidityIn", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Humidity_2, m_objMain_Screen.DeviceValue("HumidityIn", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Inside_Humidity, m_objMain_Screen.Humidity_avg, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Humidity_Out, m_objMain_Screen.DeviceValue("HumidityOut", 1), m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Wind_Direction, m_objMain_Screen.WindDir, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Wind_Speed, m_objMain_Screen.WindSpeed, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Is_Rain, m_objMain_Screen.IsRain, m_intControllerNumber)

            ' Memory versions V1 through V16 add nothing here. V17 adds egg-room temperature and
            ' humidity. Every other version, including any outside the V1–V17 range, also adds
            ' work-room and feed-area temperatures. In the last two cases this applies only to
            ' Platinum 2, 8, 20 and 20_RS.
            If m_objTablesPreferencesInitiator.MemoryVersion >= DalnoMex.Memory_Version.V1_Version AndAlso m_objTablesPreferencesInitiator.MemoryVersion <= DalnoMex.Memory_Version.V16_Version Then

            ElseIf m_objTablesPreferencesInitiator.MemoryVersion = DalnoMex.Memory_Version.V17_Version Then
                Select Case m_enumControllerType
                    Case ControllerType.Platinum_2, ControllerType.Platinum_8, _
                         ControllerType.Platinum_20, ControllerType.Platinum_20_RS
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Egg_RoomTemperature, m_objMain_Screen.TemperatureEggRoom, m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Egg_Room_Humidity, m_objMain_Screen.HumidityEggRoom, m_intControllerNumber)
                End Select
            Else
                Select Case m_enumControllerType
                    Case ControllerType.Platinum_2, ControllerType.Platinum_8, _
                         ControllerType.Platinum_20, ControllerType.Platinum_20_RS
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Egg_RoomTemperature, m_objMain_Screen.TemperatureEggRoom, m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Egg_Room_Humidity, m_objMain_Screen.HumidityEggRoom, m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Work_Room_Temperature, m_objMain_Screen.TemperatureWorkRoom, m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Feed_Room_Temperature, m_objMain_Screen.TemperatureFeedArea, m_intControllerNumber)
                End Select

            End If
            ' The memory version enum is compared with a plain integer here, so this depends on
            ' its numeric value.
            If m_objTablesPreferencesInitiator.MemoryVersion >= 18 Then

                ' Kept in a member so the treatment state outlives this call.
                Ammonia_Treatment = m_objMain_Screen.AmmoniaTreatment


                ' Builds one keyed string holding both the treatment value and the ammonia level.
                ' For example, treatment 1 and level "12" give
                ' "LangKey_ParametersOnly_3||$1||/||12".
                Dim Ammonia_treatment_status As String = String.Format("LangKey_ParametersOnly_3{0}${1}{2}/{3}{4}", "||", Ammonia_Treatment, "||", "||", AmmoniaLevel)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Ammonia_Treatment, Ammonia_treatment_status, m_intControllerNumber)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Lighter refresh that touches only the frequently changing values. SelectedLanguage is not
    ''' read here either.
    ''' </summary>
    Protected Sub ShowSensorsParametersValuesInFastMainScreen(ByVal SelectedLanguage As Lang)
        Try
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Average_Temperature, m_objFastMain_Screen.AvrageTemperature, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Current_CFM_level, m_objFastMain_Screen.CurrentLevelCFM, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CFM_Percents, m_objFastMain_Screen.CFMPercentage, m_intControllerNumber)

            ' Same -1 sentinel and 1/10000 scaling as the full refresh.
            Dim intFeedConsumptionRate As Integer = m_objFastMain_Screen.FeedConsumptionRate
            If -1 = intFeedConsumptionRate Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Feed_Consumption_Rate, Utilities.LANG_KEY_NA, m_intControllerNumber)
            Else
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Feed_Consumption_Rate, String.Format("{0:0.00}", intFeedConsumptionRate / 10000), m_intControllerNumber)
            End If

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Daily_Water, m_objFastMain_Screen.DailyWater, m_intControllerNumber)
            ' From memory version 33 on, the water/feed rate and the daily male and female
            ' mortality, cull and moved totals are added. These come from MainScreen, not from
            ' m_objFastMain_Screen.
            If m_objTablesPreferencesInitiator.MemoryVersion >= 33 Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Daily_WaterFeedRate, MainScreen.Daily_WaterFeedRate, m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Total_Dayly_Male_Mortality, MainScreen.TotalDailyMaleMortality, m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Total_Dayly_Female_Mortality, MainScreen.TotalDailyFemaleMortality, m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Total_Dayly_Male_Cult, MainScreen.TotalDailyMaleCult, m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Total_Dayly_Female_Cult, MainScreen.TotalDailyFemaleCult, m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Total_Dayly_Male_Moved, MainScreen.TotalDailyMaleMoved, m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Total_Dayly_Female_Moved, MainScreen.TotalDailyFemaleMoved, m_intControllerNumber)

            End If

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Daily_Feed, m_objFastMain_Screen.DailyFeed, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.WOD_Pressure, m_objFastMain_Screen.Wod_Pressure, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Avrage_Weight, m_objFastMain_Screen.AvrageWeight, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Number_Of_Weights, m_objFastMain_Screen.NumberOfWeights, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Tunnel_Temperature, m_objFastMain_Screen.TunnelTemperature, m_intControllerNumber)
            ' Uses the same failure flag, zero pressure from m_objProgramConfigData and fail key
            ' as the full refresh.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Static_Pressure, m_objFastMain_Screen.StaticPressure(m_enumPressureCardFailed = YES_NO.YES, m_objProgramConfigData.ZeroPressure, "LangKey_Fail"), m_intControllerNumber)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Writes one key per temperature sensor and, from memory version 18 on, reads egg counters and
    ''' the ammonia level depending on controller type. Sensors are numbered from 1, and device n
    ''' maps to the key n-1 places after Temperature_1.
    ''' </summary>
    Private Sub UpdateTemperatureSensorsValue()

        Dim dictTempSensors As New Dictionary(Of Integer, MainScreenParametersKeys)
        Dim i As Integer = 1
        Dim intMaxTemperatureSensors As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature")
        ' Relies on the temperature keys being consecutive enum values starting at Temperature_1.
        ' With 3 sensors, the keys are Temperature_1, Temperature_1+1 and Temperature_1+2. With 0
        ' sensors the range is empty and nothing is written.
        For enumValue As MainScreenParametersKeys = MainScreenParametersKeys.Temperature_1 To MainScreenParametersKeys.Temperature_1 + intMaxTemperatureSensors - 1
            dictTempSensors.Add(i, enumValue)
            i = i + 1
        Next

        For Each intKey As Integer In dictTempSensors.Keys
            ' The dictionary key doubles as the device number passed to DeviceValue, so key 1
            ' reads temperature device 1.
            m_objMainScreenParametersManager.UpdateItemValueByKey(dictTempSensors(intKey), m_objMain_Screen.DeviceValue("Temperature", CShort(intKey)), m_intControllerNumber)
        Next

        If m_objTablesPreferencesInitiator.MemoryVersion >= 18 Then
            Select Case m_enumControllerType
                ' Platinum_25 models always get egg counters and ammonia once memory version 18 is
                ' reached, with egg-counter keys built the same consecutive way as the temperature
                ' keys.
                Case ControllerType.Platinum_25, ControllerType.Platinum_25_RS
                    Dim dictEggCountSensors As New Dictionary(Of Integer, MainScreenParametersKeys)
                    i = 1
                    Dim intMaxEggSensors As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter")
                    For enumValue As MainScreenParametersKeys = MainScreenParametersKeys.Egg_Counter_1 To MainScreenParametersKeys.Egg_Counter_1 + intMaxEggSensors - 1
                        dictEggCountSensors.Add(i, enumValue)
                        i = i + 1
                    Next

                    For Each intKey As Integer In dictEggCountSensors.Keys
                        m_objMainScreenParametersManager.UpdateItemValueByKey(dictEggCountSensors(intKey), m_objMain_Screen.DeviceValue("EggCounter", CShort(intKey)), m_intControllerNumber)
                    Next

                    DisposeObject(dictEggCountSensors)


                    i = 1
                    ' Only ammonia device 1 is read. An empty reading is replaced with "- - -" so
                    ' the ammonia status string still has a visible level.
                    AmmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", CShort(i))
                    If AmmoniaLevel = "" Then AmmoniaLevel = "- - -"

                ' Platinum_20 models need memory version 22. For versions 18 to 21 neither egg
                ' counters nor ammonia are read, so AmmoniaLevel keeps whatever value it had
                ' before this call.
                Case ControllerType.Platinum_20, ControllerType.Platinum_20_RS
                    If m_objTablesPreferencesInitiator.MemoryVersion >= 22 Then
                        Dim dictEggCountSensors As New Dictionary(Of Integer, MainScreenParametersKeys)
                        i = 1
                        Dim intMaxEggSensors As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter")
                        For enumValue As MainScreenParametersKeys = MainScreenParametersKeys.Egg_Counter_1 To MainScreenParametersKeys.Egg_Counter_1 + intMaxEggSensors - 1
                            dictEggCountSensors.Add(i, enumValue)
                            i = i + 1
                        Next

                        For Each intKey As Integer In dictEggCountSensors.Keys
                            m_objMainScreenParametersManager.UpdateItemValueByKey(dictEggCountSensors(intKey), m_objMain_Screen.DeviceValue("EggCounter", CShort(intKey)), m_intControllerNumber)
                        Next
                        i = 1
                        AmmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", CShort(i))
                        If AmmoniaLevel = "" Then AmmoniaLevel = "- - -"

                        DisposeObject(dictEggCountSensors)
                    End If
                ' All other controller types only read ammonia, with the same empty-to-"- - -"
                ' substitution.
                Case Else

                    i = 1
                    AmmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", CShort(i))
                    If AmmoniaLevel = "" Then AmmoniaLevel = "- - -"

            End Select

        End If
        DisposeObject(dictTempSensors)

    End Sub

    ''' <summary>
    ''' Writes the humidity-treatment, cool-pad flush, nipple flush and CO2-treatment flags. From
    ''' memory version 27 it also writes the THI flag.
    ''' </summary>
    Protected Sub ParseMainScreenStatusFlags()
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Humidity_Treatment, m_objMain_Screen.HumidityTreatment, m_intControllerNumber)
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CoolPad_Flush, m_objMain_Screen.CoolPadFlush, m_intControllerNumber)
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Nipple_Flush, m_objMain_Screen.NippleFlush, m_intControllerNumber)
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2_Treatment, m_objMain_Screen.CO2Treatment, m_intControllerNumber)
        If m_objTablesPreferencesInitiator.MemoryVersion >= 27 Then
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Is_THI, m_objMain_Screen.IsTHI, m_intControllerNumber)
            ' The THI flag is also cached as a YES_NO value in m_boolIs_THI so other class code
            ' can check it without going back to the screen data.
            m_boolIs_THI = CType(m_objMain_Screen.IsTHI, YES_NO)
        End If
    End Sub

    ''' <summary>
    ''' Writes the silo keys Silo_1 to Silo_8 and keeps the feed inventory array in step. Old memory
    ''' layouts write raw device values, and newer ones write a ControllerSiloStatus per silo.
    ''' </summary>
    Private Sub UpdateFeedersValue()
        Dim dictSiloSensors As New Dictionary(Of Integer, MainScreenParametersKeys)
        Dim i As Integer = 1
        ' The map has exactly eight entries, 1 to 8. A silo number outside that range makes the
        ' later dictionary lookup throw KeyNotFoundException, which ends the refresh.
        For enumValue As MainScreenParametersKeys = MainScreenParametersKeys.Silo_1 To MainScreenParametersKeys.Silo_8
            dictSiloSensors.Add(i, enumValue)
            i = i + 1
        Next

        Dim siloStatus As PlatinumPro.DashBoard.ControllerSiloStatus
        ' Memory versions 0 through V4 read silo device numbers from the Silo group for the
        ' RTU_OUT_8_DI_REVERSED card kind.
        If 0 <= m_objTablesPreferencesInitiator.MemoryVersion AndAlso m_objTablesPreferencesInitiator.MemoryVersion <= DalnoMex.Memory_Version.V4_Version Then
            Dim lstSiloGroupDevicesNumbers As New List(Of Short)(m_objDevicesGroupsManager.GroupDevicesNumbers(DalnoMex.DevicesGroupsNames.Silo, CARD_KIND.RTU_OUT_8_DI_REVERSED, True))
            ' The inventory index follows list order, but the display key follows the device
            ' number. For list {2, 5}, inventory slots 0 and 1 get silos 2 and 5, shown under
            ' Silo_2 and Silo_5.
            i = 0
            For Each sh As Short In lstSiloGroupDevicesNumbers
                m_arraySngTotalFeedInventory(i) = m_objMain_Screen.DeviceValue("Silo", CShort(sh))
                m_objMainScreenParametersManager.UpdateItemValueByKey(dictSiloSensors(sh), m_objMain_Screen.DeviceValue("Silo", CShort(sh)), m_intControllerNumber)
                i = i + 1
            Next
        Else
            ' Newer versions walk silos 1 to the group maximum. A maximum above eight fails on the
            ' map lookup below.
            For iSilo As Byte = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup(DevicesGroupsNames.Silo)
                ' Reset on every pass, so a silo with an empty value is written with this reset
                ' status rather than the previous silo's data.
                siloStatus = Nothing
                With m_objMain_Screen

                    If m_objMain_Screen.SiloValue(CShort(iSilo)) <> "" Then


                        ' Errors from converting the silo value into the inventory array are
                        ' swallowed, so the silo status below is still filled and written.
                        Try
                            m_arraySngTotalFeedInventory(iSilo - 1) = m_objMain_Screen.SiloValue(CShort(iSilo))
                        Catch ex As Exception

                        End Try


                        siloStatus.Value = m_objMain_Screen.SiloValue(CShort(iSilo))
                        siloStatus.MaxValue = m_objMain_Screen.SiloMaxValue(CShort(iSilo))
                        siloStatus.SiloID = iSilo
                        ' A value of -1 is shown as "----" rather than as a number.
                        If siloStatus.Value = -1 Then
                            siloStatus.Value = "----"
                        End If
                    Else
                        ' An empty silo value is only logged through WriteErrorToFile. The message
                        ' text goes in the project-name argument and the other arguments are zero,
                        ' empty or False.
                        Dim strExceptionText As String = ""
                        Dim strCodeSegment As String = ""
                        Dim intErrorLine As Integer = 0
                        Dim int_Device_Number As Integer = 0
                        Dim strProjName As String = "m_objMain_Screen.SiloValue(i) is empty string."
                        Dim int_Counter As Integer = 0
                        Dim bool_isWriteToLogBoardOnly As Boolean = False
                        Dim strAdditionalDetailes As String = ""
                        Utilities.WriteErrorToFile(strExceptionText, strCodeSegment, intErrorLine, _
                                        int_Device_Number, strProjName, int_Counter, bool_isWriteToLogBoardOnly, strAdditionalDetailes)

                    End If

                End With
                ' Runs for each silo in range, whether or not its value was empty.
                m_objMainScreenParametersManager.UpdateItemValueByKey(dictSiloSensors(iSilo), siloStatus, m_intControllerNumber)
            Next
        End If
        DisposeObject(dictSiloSensors)
    End Sub

#End Region


End Class
