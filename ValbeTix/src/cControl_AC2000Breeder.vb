' Adapts the inherited AC2000 broiler controller class to report itself as a breeder, with its own
' table assembly name and main-screen object. Its main job is one main-screen read: it requests
' the frame over communication and maps protocol errors to read states, starts config loading
' once, and reads alarms. It then copies the frame and publishes each value by key into the
' main-screen parameters manager, then into the grid. CreateMainScreenObject must have set
' m_objMainScreen before a read. VentMode and HouseBroodingMode are derived from
' TablesPreferencesInitiatorObj, and the read publishes both.
Imports DalnoMex
Imports SolnoLio
Imports ProtocolError = Communication.ProtocolError
Imports SelveMex

Class cControl_AC2000Breeder
    Inherits cControl_AC2000Broiler

#Region "Public Properties"

#End Region

#Region "Construct"

    Sub New(_objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)
        ' The base constructor runs first, so this assignment replaces whatever table assembly
        ' name it set; the value matches what TablesAssemblyName returns.
        _tablesAssemblyName = "AC2000_Breeder"
    End Sub

#End Region

    Public Overrides ReadOnly Property IsBreeder As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Declared Shadows, not Overrides, so a call through a base-typed reference gets the base
    ''' property; the Me.VentMode call in ReadAndDisplayMainScreenData binds to this one.
    ''' </summary>
    Public Shadows ReadOnly Property VentMode As Integer
        'Starting AC200 6.4.0
        'a)	Values
        '1: VMin
        '2: VMax individual, per house

        Get

            VentMode = 1
            ' A TunnelLevel of 0 or less keeps the mode at 1 whatever the vent level. Example:
            ' TunnelLevel 5 with vent_level 7 gives 2; with vent_level 4 it gives 1.
            If (m_objMainScreen.MainScreen.vent_level >= TablesPreferencesInitiatorObj.TunnelLevel And TablesPreferencesInitiatorObj.TunnelLevel > 0) Then VentMode = 2
        End Get

    End Property

    Public Overrides ReadOnly Property HouseBroodingMode As Byte
        Get
            ' Only the EmptyHouse preference is checked; YES yields 4 and anything else yields 0,
            ' and this byte is published as House_Mode and in the overview status.
            If (TablesPreferencesInitiatorObj.EmptyHouse = YES_NO.YES) Then
                HouseBroodingMode = 4
            Else
                HouseBroodingMode = 0
            End If
        End Get
    End Property

    Public Overrides Sub InitiateTablePreferences()
        Try
            ' If the base call throws, the exception is logged and swallowed, so ACType is left
            ' unset rather than marked Breeder.
            MyBase.InitiateTablePreferences()
            TablesPreferencesInitiatorObj.ACType = AC2000Type.Breeder
        Catch ex As Exception
            WriteErrorToFile("Controller_AC2000", "InitiateTablePreferences", m_intControllerNumber, 0, ex.ToString, 0, False, "")
        End Try
    End Sub

    Public Overrides Function ExportOverviewStatus(SelectedLanguage As Lang) As clsOverviewStatus
        Dim objReturn As New clsOverviewStatus
        ' The status fields are read while holding m_objOverviewStatusLock. Only year, month, day,
        ' hour and minute of the controller time are copied; seconds are dropped.
        SyncLock m_objOverviewStatusLock
            Dim objControllerTime As New structDT
            objControllerTime.Year = Me.ControllerTime.Year
            objControllerTime.Month = Me.ControllerTime.Month
            objControllerTime.Day = Me.ControllerTime.Day
            objControllerTime.Hour = Me.ControllerTime.Hour
            objControllerTime.Minute = Me.ControllerTime.Minute
            objReturn.ControllerDT = objControllerTime
            objReturn.GrowthDay = Me.GrowthDay
            objReturn.HouseBoordingStatus = HouseBroodingMode
        End SyncLock
        Return objReturn
    End Function

    Public Overrides Sub CreateMainScreenObject()
        ' ReadAndDisplayMainScreenData dereferences this object at its first step; if it is
        ' Nothing, the exception is caught there and the read returns PROCESS_FAILED.
        m_objMainScreen = New AC2000_Breeder.MainScreen()
    End Sub

    Public Overrides Function ReadAndDisplayMainScreenData(TableObj As cTable,
                                                           SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        Dim strTemp As Object
        Dim AL_Error As ProtocolError
        Try
            AL_Error = m_objMainScreen.ReadMainScreen(m_intControllerNumber,
                                                       modGlobals.config_set.comm_set.ReloadProtocolConfig)
            ' Only NO_ERROR_ACK falls through to the data fill; every other protocol result
            ' returns before alarms or values are touched, and only the no-reply case is logged.
            Select Case AL_Error
                Case ProtocolError.NO_ERROR_ACK
                Case ProtocolError.ERR_NO_COMM_AVAILABLE
                    Return MainScreenTableReadProcessStates.NO_COMMUNICATION_AVAILABLE
                Case ProtocolError.ERR_NO_REPLY_RECEIVED
                    WriteErrorToFile("Ac2000Breeder", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, "Time out waiting for main screen request", 0, False, "", Nothing)
                    Return CType(ProtocolError.ERR_NO_REPLY_RECEIVED, MainScreenTableReadProcessStates)
                Case Else
                    Return MainScreenTableReadProcessStates.PROCESS_FAILED
            End Select
        Catch ex As Exception
            ' Exceptions thrown by the frame read itself are not logged, unlike those in the fill
            ' section below.
            Return MainScreenTableReadProcessStates.PROCESS_FAILED
        End Try
        ' The flag is set before the call, so while it stays True later reads skip
        ' HandleLoadControllerConfigData.
        If _isLoadControllerConfigDataThreadRun = False Then
            _isLoadControllerConfigDataThreadRun = True
            HandleLoadControllerConfigData()
        End If
        Try
            ' Alarms are read before the frame is copied, so a failed alarm read leaves every key
            ' unpublished for this pass.
            If Me.ReadAlaramsFromController(SelectedLanguage) = False Then
                Return MainScreenTableReadProcessStates.PROCESS_FAILED
            End If
            ' CopyData runs before any MainScreen field is read below.
            m_objMainScreen.CopyData(DataDirection.READ)
            ReadControllerTime()
            ' The reset runs before every UpdateItemValueByKey in this pass.
            m_objMainScreenParametersManager.ResetAllParametersValues(m_intControllerNumber)
            load_alarm_value_to_main_screen_array()
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Growth_Day, m_objMainScreen.MainScreen.growth_day, Me.m_intControllerNumber)
            ' The growth day is published as a key and also stored on the preferences initiator.
            m_objTablesPreferencesInitiator.GrowthDay = m_objMainScreen.MainScreen.growth_day
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Time, m_strControllerTime, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.House_Mode, Me.HouseBroodingMode, Me.m_intControllerNumber)
            ' Raw temperatures are divided by 100 before TempToView; for example, 2150 is passed
            ' as 21.5.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Set_Temperature, m_objMainScreen.TempToView(m_objMainScreen.MainScreen.target / 100), Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Heating_Temperatue, m_objMainScreen.TempToView(m_objMainScreen.MainScreen.heat_temp / 100), Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling_Temperatue, m_objMainScreen.TempToView(m_objMainScreen.MainScreen.cool_temp / 100), Me.m_intControllerNumber)
            'minimum humidity
            If m_objMainScreen.MainScreen.target_humidity = &H3E8 Then
                ' Only the exact raw value 1000 is shown as "---"; any other value is divided by
                ' 10 and rounded to a whole number, so 652 shows "65".
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Target_Humidity, "---", Me.m_intControllerNumber)
            Else
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Target_Humidity, Format(m_objMainScreen.MainScreen.target_humidity / 10, "##0"), Me.m_intControllerNumber)
            End If
            ' Sensor levels need major above 8, or major 8 with minor >= 12. Otherwise all six
            ' keys read "N/A".
            If Me.m_intControllerVerMajor > 8 Or (Me.m_intControllerVerMajor = 8 And Me.m_intControllerVerMinor >= 12) Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_1, m_objMainScreen.MainScreen.TemperatureSensor_1, Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_2, m_objMainScreen.MainScreen.TemperatureSensor_2, Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_3, m_objMainScreen.MainScreen.TemperatureSensor_3, Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_4, m_objMainScreen.MainScreen.TemperatureSensor_4, Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_5, m_objMainScreen.MainScreen.TemperatureSensor_5, Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_6, m_objMainScreen.MainScreen.TemperatureSensor_6, Me.m_intControllerNumber)
            Else
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_1, "N/A", Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_2, "N/A", Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_3, "N/A", Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_4, "N/A", Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_5, "N/A", Me.m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Temperature_Sensor_6, "N/A", Me.m_intControllerNumber)
            End If
            ' Only the minor version is tested here, so the CO2 keys are updated whenever the
            ' minor is 11 or more, whatever the major; otherwise this pass leaves them alone. A
            ' CO2 reading of -1 is shown as "---".
            If Me.m_intControllerVerMinor >= 11 Then
                If m_objMainScreen.MainScreen.CO2Sensor = -1 Then
                    strTemp = "---"
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2, strTemp, Me.m_intControllerNumber)
                Else
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2, m_objMainScreen.MainScreen.CO2Sensor, Me.m_intControllerNumber)
                End If
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2_Target, m_objMainScreen.MainScreen.CO2Target, Me.m_intControllerNumber)
            End If
            ' This key is set to "N/A" on every read, regardless of version.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2_PERCENT, "N/A", Me.m_intControllerNumber) 'for old AC4000 partner
            strTemp = m_objMainScreen.MainScreen.target_pressure
            ' Major version 8 or above converts with PressureConvert_AC2000PLUS_SE using 1 as the
            ' second argument; lower majors use Pressure_Convert_AC2000. Static pressure below
            ' follows the same rule.
            If Me.m_intControllerVerMajor >= 8 Then
                strTemp = (m_objMainScreen.PressureConvert_AC2000PLUS_SE(strTemp, 1)).ToString
            Else
                strTemp = (m_objMainScreen.Pressure_Convert_AC2000(strTemp)).ToString
            End If

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Target_Pressure, strTemp, Me.m_intControllerNumber)


            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.VENT_MODE, Me.VentMode, Me.m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.VENT_LEVEL, m_objMainScreen.MainScreen.vent_level, Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Average_Temperature, m_objMainScreen.AvrageTemperature, Me.m_intControllerNumber)
            ' The inside humidity is divided by 10 with no format string, so 520 is published as
            ' 52 while the same raw outside humidity shows "52.0".
            strTemp = (Val(m_objMainScreen.MainScreen.humidity) / 10)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Inside_Humidity, strTemp, Me.m_intControllerNumber)

            ' Readings below -2000 show "--"; -2000 itself and anything above go through
            ' TempToView_Int.
            If m_objMainScreen.MainScreen.temp_out < -2000 Then
                strTemp = "--"
            Else
                strTemp = m_objMainScreen.MainScreen.temp_out
                strTemp = m_objMainScreen.TempToView_Int(strTemp)
            End If
            If IsNumeric(strTemp) Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Outside_Temperature, strTemp, Me.m_intControllerNumber)
            Else
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Outside_Temperature, strTemp, Me.m_intControllerNumber)
            End If

            strTemp = m_objMainScreen.MainScreen.humidity_out
            ' One decimal is always shown: 457 gives "45.7" and 0 gives "0.0".
            strTemp = Format(strTemp / 10, "#0.0")
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Outside_Humidity, strTemp, Me.m_intControllerNumber)


            strTemp = m_objMainScreen.MainScreen.static_pressure
            If Me.m_intControllerVerMajor >= 8 Then
                strTemp = (m_objMainScreen.PressureConvert_AC2000PLUS_SE(strTemp, 1)).ToString
            Else
                strTemp = (m_objMainScreen.Pressure_Convert_AC2000(strTemp)).ToString
            End If


            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Static_Pressure, strTemp, Me.m_intControllerNumber)

            '''''''Daily''''''''
            strTemp = m_objMainScreen.MainScreen.weight(0) / 1000
            ' Each weight is divided by 1000 and shown with three decimals: 1234 gives "1.234" and
            ' 500 gives "0.500". Indexes 0, 1 and 2 feed the dead, live and screen weight keys.
            strTemp = Format(strTemp, "#0.000")
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.DEAD_WEIGHT_DAILY, strTemp, Me.m_intControllerNumber)
            strTemp = m_objMainScreen.MainScreen.weight(1) / 1000
            strTemp = Format(strTemp, "#0.000")
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.LIVE_WEIGHT_DAILY, strTemp, Me.m_intControllerNumber)
            strTemp = m_objMainScreen.MainScreen.weight(2) / 1000
            strTemp = Format(strTemp, "#0.000")
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.ScreenWeight_DAILY, strTemp, Me.m_intControllerNumber)
            ' The "#####0" format rounds to a whole number and still shows "0" for zero.
            strTemp = Format(m_objMainScreen.MainScreen.daily_water, "#####0")
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Daily_Water, strTemp, Me.m_intControllerNumber)
            strTemp = Format(m_objMainScreen.MainScreen.daily_feed, "#####0")
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.DAILY_Feed, strTemp, Me.m_intControllerNumber)

            ''''''''''sensors''''''''''''''''''
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Heaters, LANG_KEY_ON_OFF(m_objMainScreen.MainScreen.heater), Me.m_intControllerNumber)
            ' LANG_KEY_ON_OFF maps each output flag (heater, cooling, foggers) to the value
            ' published for its key.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling, LANG_KEY_ON_OFF(m_objMainScreen.MainScreen.cooling), Me.m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Foggers, LANG_KEY_ON_OFF(m_objMainScreen.MainScreen.foggers), Me.m_intControllerNumber)
            ' The grid is loaded only after every key above has been updated, so it reflects the
            ' complete pass; PROCESS_COMPLETED is returned only on reaching this point.
            LoadMainScreenParametersToGrid(TableObj, SelectedLanguage)
            Return MainScreenTableReadProcessStates.PROCESS_COMPLETED
        Catch ex As Exception
            ' A failure while filling values is logged and returns DATA_FILL_FAULT, which keeps it
            ' distinct from the PROCESS_FAILED returned for read or alarm failures.
            WriteErrorToFile("cControl_AC2000Breeder", "ReadMainScreen", ControlNumber, 0, ex.ToString, 0, False, "", Nothing)
            Return MainScreenTableReadProcessStates.DATA_FILL_FAULT
        End Try
    End Function

    Public Overrides Function TablesAssemblyName() As String
        Return "AC2000_Breeder"
    End Function

End Class
