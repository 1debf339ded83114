' Reads this controller's main screen, fast main screen, temperature reminder and warning tables,
' and pushes the values to the main screen parameters manager. Each table object is prepared with
' InitializeTable on m_objTablesPreferencesInitiator, then GetCommandSize, then read and copied
' with CopyData. The fast table is prepared on every read, but the main screen table is prepared
' only in InitMainScreenTableData, so that must run before ReadMainScreenTable. CheckReminder and
' CheckWarning return a freshly read table, or Nothing, based on flags held by m_objMain_Screen
' together with m_boolIsTempReminder or m_boolIsWarning.
Imports DalnoMex
Imports Communication
Imports ValbeTix.ControllerConfiguration
Imports GatewayCommObjects
Imports ValbeTix.modGlobals
Imports ValbeTix.PlatinumPro

Partial Class cControl_PlatinumPro
    Inherits BasePlatinumController

#Region "Check Reminder And Warning"

    ''' <summary>
    ''' Check if reminder temp was set 
    ''' </summary>
    Public Overrides Function CheckReminder() As SolnoLio.TempReminder
        ' The reminder table is read only when the flag saved in config for this controller
        ' differs from the main screen's TempReminderFlag, or when m_boolIsTempReminder forces a
        ' read. Because Or does not short-circuit, both operands are always evaluated.
        If config_set.global_set.TempReminderFlag(m_intControllerNumber) <> m_objMain_Screen.TempReminderFlag Or m_boolIsTempReminder Then
            ' A new table object is built on each call and is handed to the caller only when the
            ' read succeeds.
            Dim m_objTempReminder As New SolnoLio.TempReminder

            Try
                ' InitializeTable and GetCommandSize must both run before ReadData, the same order
                ' every table in this class uses.
                m_objTempReminder.InitializeTable(m_objTablesPreferencesInitiator)
                GetCommandSize(m_objTempReminder)

                ' On success the saved flag is synced to the main screen value and written with
                ' Save, so later calls skip the read until the controller's flag changes again.
                If m_objTempReminder.ReadData(m_intControllerNumber) Then
                    m_objTempReminder.CopyData()
                    config_set.global_set.TempReminderFlag(m_intControllerNumber) = m_objMain_Screen.TempReminderFlag
                    config_set.Save()

                    m_boolIsTempReminder = False
                    DalnoMex.Utilities.WriteLoggerFile("PlatinumPro", "CheckReminder", m_intControllerNumber, 0, "TempReminderFlag Is Change!")

                    Return m_objTempReminder
                Else
                    ' A failed read still stores the flag and clears the force flag, so the same
                    ' unreadable table is not requested on every cycle. Control then falls through
                    ' to the final Return Nothing.
                    config_set.global_set.TempReminderFlag(m_intControllerNumber) = m_objMain_Screen.TempReminderFlag
                    m_boolIsTempReminder = False
                    config_set.Save()
                    DalnoMex.Utilities.WriteLoggerFile("PlatinumPro", "CheckReminder", m_intControllerNumber, 0, "Received corrupted TempReminderFlag flag (" & m_objMain_Screen.TempReminderFlag.ToString() & ")!, reset the Temp reminder flag")
                End If
            Catch ex As Exception
                ' If an exception is thrown before the flag is stored, the saved value stays
                ' unchanged, so the next call tries the read again.
                DalnoMex.Utilities.WriteErrorToFile("PlatinumPro", "CheckReminder", m_intControllerNumber, 0, ex.ToString())
                Return Nothing
            End Try
        End If

        ' Reached when no change was detected or when the read failed.
        Return Nothing
    End Function

    ''' <summary>
    ''' Check if warning alarm message Exists on controller 
    ''' </summary>
    Public Overrides Function CheckWarning() As SolnoLio.WarningReminder
        ' The warning table is read only while both the main screen's TableWarningFlag and
        ' m_boolIsWarning are set.
        If (m_objMain_Screen.TableWarningFlag And m_boolIsWarning) Then
            Utilities.WriteLoggerFile("PlatinumPro", "CheckWarning", m_intControllerNumber, 0, "Check Warning", 0, config_set.DebugSet.LogMainScreenThread)
            Dim m_objWarning As New SolnoLio.WarningReminder

            Try
                m_objWarning.InitializeTable(m_objTablesPreferencesInitiator)
                GetCommandSize(m_objWarning)
                If m_objWarning.ReadData(m_intControllerNumber) Then
                    m_objWarning.CopyData()
                    ' m_boolIsWarning is cleared only after a successful read, which stops further
                    ' reads until it is set again.
                    m_boolIsWarning = False
                    Utilities.WriteLoggerFile("PlatinumPro", "Warning Table", m_intControllerNumber, 0, "TableWarningFlag Is Change!", 0, config_set.DebugSet.LogMainScreenThread)
                    Return m_objWarning
                End If

                ' A failed read leaves m_boolIsWarning set, so the read is retried on the next
                ' call while the main screen flag stays set.
                Return Nothing
            Catch ex As Exception
                Utilities.WriteErrorToFile("PlatinumPro", "Table Warning", m_intControllerNumber, 0, ex.ToString())
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function
#End Region

#Region "Main Screen Manipulations"
    ''' <summary>
    ''' Unlike ReadFastMainScreenTable, this method neither initializes the table nor computes its
    ''' command size, so it depends on InitMainScreenTableData having done both.
    ''' </summary>
    Protected Overridable Function ReadMainScreenTable() As Boolean
        Try

            ' Any pending ReloadProtocolConfig request is cleared before each main screen read.
            If config_set.comm_set.ReloadProtocolConfig Then
                config_set.comm_set.ReloadProtocolConfig = False
            End If

            ' The raw response code is kept in m_enumMainScreenReadResult, where other members of
            ' the class can see the outcome of the last read.
            m_enumMainScreenReadResult = m_objMain_Screen.ReadMainScreen(m_intControllerNumber)

            ' Codes 0 and 255 are both accepted and lead to CopyData. Any other code, for example
            ' 3, is logged and returns False without calling CopyData.
            If Not m_enumMainScreenReadResult = 255 And m_enumMainScreenReadResult <> 0 Then
                WriteErrorToFile("PlatinumPro", "ReadMainScreenTable", m_intControllerNumber, 0, String.Format("Response from controller: {0}", m_enumMainScreenReadResult.ToString()))
                Return False
            End If

            Utilities.WriteLoggerFile("PlatinumPro", "ReadMainScreenTable", description:="START call to CopyData", isImportantMessage:=config_set.DebugSet.LogMainScreenThread)
            m_objMain_Screen.CopyData()

            Return True
        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadMainScreenTable", 0, 0, ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when GetCommandSize and ReadFastMainScreen both succeed, in which case
    ''' CopyData has run.
    ''' </summary>
    Protected Overridable Function ReadFastMainScreenTable() As Boolean
        Try
            ' The inner Try only logs InitializeTable failures, so GetCommandSize and the read are
            ' still attempted.
            Try
                m_objFastMain_Screen.InitializeTable(m_objTablesPreferencesInitiator)
            Catch ex As Exception
                WriteErrorToFile("PlatinumPro", "ReadFastMainScreenTable", 0, 0, "InitializeTable" & vbNewLine & ex.ToString())
            End Try

            ' GetCommandSize returns a Boolean here, and False skips the read completely.
            If GetCommandSize(m_objFastMain_Screen) Then
                If m_objFastMain_Screen.ReadFastMainScreen(m_intControllerNumber) Then
                    Utilities.WriteLoggerFile("PlatinumPro", "ReadFastMainScreenTable", description:="START call to CopyData", isImportantMessage:=config_set.DebugSet.LogMainScreenThread)
                    m_objFastMain_Screen.CopyData()
                    Utilities.WriteLoggerFile("PlatinumPro", "ReadFastMainScreenTable", description:="END", isImportantMessage:=config_set.DebugSet.LogMainScreenThread)

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadFastMainScreenTable", 0, 0, ex.ToString())
            Return False
        End Try
    End Function

    Friend Overrides Sub InitMainScreenTableData()
        m_objMain_Screen.InitializeTable(m_objTablesPreferencesInitiator)
        ' For memory version Version_11 and later, the main screen's PressureToView is set as the pressure function. The cast
        ' throws if the initiator is not a PP_ProTablesPreferencesInitiatorObj.
        If (Me.ControllerInfo.ControllerMemoryVersion >= [Enum].Parse(GetType(DalnoMex.Memory_Version), "Version_11")) Then
            ' The delegate is bound to this main screen instance, so the initiator calls
            ' PressureToView on the table this class reads.
            CType(m_objTablesPreferencesInitiator, PP_ProTablesPreferencesInitiatorObj).PressureToViewFunction = AddressOf m_objMain_Screen.PressureToView
        End If

        ' The command size is computed after initialization and after the delegate hookup, and
        ' TableSize is logged from the result.
        GetCommandSize(m_objMain_Screen)
        WriteLoggerFile("clsControllerManager", "InitMainScreenTableData", m_intControllerNumber, 0, String.Format("Init main screen ==> table size {0}", m_objMain_Screen.TableSize))
    End Sub

    Protected Sub ShowStatusParametersValuesInFastMainScreen(ByVal SelectedLanguage As Lang)
        Try
            ' The time text is cut at its last colon, so "12:34:56" becomes "12:34". A value with
            ' no colon makes Substring(0, -1) throw, and the Catch then skips every update below.
            Dim objCurTime As String = m_objFastMain_Screen.Time

            If Not String.IsNullOrEmpty(objCurTime) Then
                objCurTime = objCurTime.ToString().Substring(0, objCurTime.ToString().LastIndexOf(":"))
            Else
                objCurTime = String.Empty
            End If

            Utilities.WriteLoggerFile("PlatinumPro", "ShowStatusParametersValuesInFastMainScreen", description:=String.Format("Time Read From Controller: {0}", objCurTime), isImportantMessage:=config_set.DebugSet.LogMainScreenThread)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Time, objCurTime, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_SIREN, m_objFastMain_Screen.IsSiren, m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_LOCKED, m_objFastMain_Screen.IsControllerLocked, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_CYCLE, m_objFastMain_Screen.Cycle, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_ON_CYCLE, m_objFastMain_Screen.CycleStatus, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_CYCLE_TIME, m_objFastMain_Screen.CycleTime, m_intControllerNumber)

            ' The stored value is a language key, not display text, chosen by whether the cycle is
            ' on. IIf evaluates both arguments.
            Dim next_cycle_state As String = IIf(FastMainScreen.IsCycleOn, "LangKey_NextOn", "LangKey_NextOff")
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_CYCLE_STATE, next_cycle_state, m_intControllerNumber)

        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "ShowStatusParametersValuesInFastMainScreen", m_intControllerNumber, 0, ex.ToString())
        End Try
    End Sub

    Protected Sub ShowStatusParametersValuesInMainScreen(ByVal SelectedLanguage As Lang)
        Try
            'Growth Day
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Growth_Day, m_objMain_Screen.Day, m_intControllerNumber)

            ' The growth day is also cached in m_intGrowthDay for other members of the class.
            m_intGrowthDay = m_objMain_Screen.Day

            ' Trimmed at the last colon in the same way as the fast screen, with the same
            ' exception when no colon is present.
            Dim objCurTime As String = m_objMain_Screen.Time

            If Not String.IsNullOrEmpty(objCurTime) Then
                objCurTime = objCurTime.ToString().Substring(0, objCurTime.ToString().LastIndexOf(":"))
            Else
                objCurTime = String.Empty
            End If

            Utilities.WriteLoggerFile("PlatinumPro", "ShowStatusParametersValuesInMainScreen", m_intControllerNumber, 0, String.Format("Controller Time: {0}", objCurTime), 0, config_set.DebugSet.LogMainScreenThread)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Time, objCurTime, m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TemperatureCurve, m_objMain_Screen.TemperatureCurve, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IsHouseInBrooding, HouseBroodingMode, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_SIREN, m_objMain_Screen.IsSiren, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_FEED, m_objMain_Screen.IsFeeding, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_LOCKED, m_objMain_Screen.IsControllerLocked, m_intControllerNumber)

            'Vent And Precision Mode
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Vent_Mode, m_objMain_Screen.Vent_Mode, m_intControllerNumber)
            ' The configurator's vent mode follows the controller's reported vent mode on each
            ' update.
            m_objConfigurator.VentMode = m_objMain_Screen.Vent_Mode

            Dim strDisplayText As String = "---"

            ' The precision level is shown only when the program config's vent mode is PRECISION;
            ' otherwise "---" is displayed.
            If m_objProgramConfigData.VentMode = VentMode.PRECISION Then
                strDisplayText = m_objMain_Screen.PrecisionLevel
            End If

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.PrecisionType, strDisplayText, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.VentMin, m_objMain_Screen.MinVentLevel, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.VentMax, m_objMain_Screen.MaxVentLevel, m_intControllerNumber)

            'Temperature
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Set_Temperature, m_objMain_Screen.Set_Temperature, m_intControllerNumber)
            ' The set temperature is cached for other members along with being displayed.
            m_intControllerCurrentSetTemperature = m_objMain_Screen.Set_Temperature

            ' Daily feed, mortality, cull and moved totals are pushed only for memory Version_33
            ' and later. With older memory versions those keys keep whatever value they last had.
            If m_objTablesPreferencesInitiator.MemoryVersion >= [Enum].Parse(GetType(DalnoMex.Memory_Version), "Version_33") Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Daily_DayFeedRate, MainScreen.Daily_WaterFeedRate, m_intControllerNumber)

                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TOTAL_MALE_MORTALITY, MainScreen.TotalDailyMaleMortality, m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TOTAL_FEMALE_MORTALITY, MainScreen.TotalDailyFemaleMortality, m_intControllerNumber)

                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TOTAL_MALE_CULT_REMOVAL, MainScreen.TotalDailyMaleCult, m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TOTAL_FEMALE_CULT_REMOVAL, MainScreen.TotalDailyFemaleCult, m_intControllerNumber)

                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TOTAL_MALE_MOVED, MainScreen.TotalDailyMaleMoved, m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TOTAL_FEMALE_MOVED, MainScreen.TotalDailyFemaleMoved, m_intControllerNumber)
            End If

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.OFFSET_TEMPERATURE, m_objMain_Screen.OffsetTemperature, m_intControllerNumber)

            'Pressure
            m_floatTargetPressure = CSng(m_objMain_Screen.Target_Pressure)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Target_Pressure, m_objMain_Screen.TargetPressureConverted(m_objProgramConfigData.ZeroPressure), m_intControllerNumber)

            'Status flags
            ParseMainScreenStatusFlags()

            ' The cycle values come from the fast main screen object, so this full update shows
            ' whatever the most recent fast read copied.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_CYCLE, m_objFastMain_Screen.Cycle, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_ON_CYCLE, m_objFastMain_Screen.CycleStatus, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_CYCLE_TIME, m_objFastMain_Screen.CycleTime, m_intControllerNumber)

            Dim next_cycle_state As String = IIf(FastMainScreen.IsCycleOn, "LangKey_NextOn", "LangKey_NextOff")
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IS_CYCLE_STATE, next_cycle_state, m_intControllerNumber)

            ' The flock number is cached last, so an exception anywhere above leaves the previous
            ' value in place.
            m_intFlockNumber = m_objMain_Screen.Flock
        Catch ex As Exception
            ' An exception stops the remaining updates, but values already pushed to the manager
            ' stay as they are.
            Utilities.WriteErrorToFile("PlatinumPro", "ShowStatusParametersValuesInMainScreen", m_intControllerNumber, 0, ex.ToString())
        End Try
    End Sub
#End Region
End Class
