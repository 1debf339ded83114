' Reads one AC2000 controller (broiler, breeder and PLUS types) and turns its data into
' main-screen parameters, dashboard rows, overview snapshots and menu tables.
' ReadAndDisplayMainScreenData is the main cycle. It reads the main-screen table and, on its first
' success, starts a background thread that re-reads the configuration table every minute. It then
' reads flock number, time and alarms, resets every main-screen parameter and fills them again
' from converted values. Many values are scaled or converted according to controller type and
' firmware major and minor version, and the same pressure conversion cascade appears in both the
' main-screen and dashboard code. Members such as m_enumEmptyHouse, m_objAlarms, m_objMainScreen
' and m_objTablesPreferencesInitiator are written by one path and read by others, so dashboard
' values always come from the latest main-screen read.
Imports DalnoMex
Imports Communication
Imports System.Threading
Imports SolnoLio
Imports System.Reflection
Imports AC2000_Broiler


Friend Class cControl_AC2000Broiler
    Inherits cController

#Region "Consts"
    ''' <summary>
    ''' Written into the CO2 and CO2-target dashboard cells when the controller type or minor
    ''' version offers no value, so those cells hold "-255" instead of staying DBNull.
    ''' </summary>
    Private Const NULL_EMPTY_VAL As Integer = -255
#End Region

#Region "General Declarations"

    ''' <summary>
    ''' Pause in milliseconds between configuration re-reads in LoadControllerConfigData, so the
    ''' configuration table is polled once every 60 seconds while the loop runs.
    ''' </summary>
    Protected Const LoadControllerConfigDataInterval As Integer = 60000
    Protected default_nof_sensors_rows As Short = 10
    Protected default_nof_status_rows As Short = 8
    Protected default_nof_relays_rows As Short = 3


    Protected Const ALARM_MAINSCREEN_INDEX As Byte = 0
    ''' <summary>
    ''' Holds the alarm table from the latest ReadAlaramsFromController call;
    ''' load_alarm_value_to_main_screen_array reads it, so the alarm read must come first in each
    ''' main-screen cycle.
    ''' </summary>
    Protected m_objAlarms As NetAlarm
    Protected m_intControllerSubType As AC2000_Broiler.ACControllerSubType
    ''' <summary>
    ''' Last time text from ReadControllerTime; it is emptied before each read, so after a failed
    ''' read the main screen's Time is set to an empty string.
    ''' </summary>
    Protected m_strControllerTime As String
    Protected m_strControllerGrowthDay As String
    ''' <summary>
    ''' Derived in the ControlType setter and copied into the tables preferences initiator by
    ''' InitiateTablePreferences; a type the setter does not list keeps whatever value was there,
    ''' AC2000 at first.
    ''' </summary>
    Public m_enumACType As AC2000Type = AC2000Type.AC2000
    ''' <summary>
    ''' Filled by LoadRelaysLayout with the installed relay functions; AddRange appends, so each
    ''' call adds its entries after those from earlier calls.
    ''' </summary>
    Private m_listIntRelaysLayout As New List(Of Byte)

    'VELVONO PHASE 2
    Public _tablesAssemblyName As String


   


    ''' <summary>
    ''' Background thread running LoadControllerConfigData; created in
    ''' HandleLoadControllerConfigData and aborted by StopLoadControllerConfigDataThread.
    ''' </summary>
    Protected _loadControllerConfigDataThread As Thread
    ''' <summary>
    ''' Serves as both the start guard and the loop condition: ReadAndDisplayMainScreenData sets it
    ''' before starting the thread so the thread starts once, and LoadControllerConfigData polls
    ''' while it is True. Within this class it is only ever set to True, so once the loop ends on a
    ''' failed read the thread is not started again.
    ''' </summary>
    Protected _isLoadControllerConfigDataThreadRun As Boolean = False

#End Region
#Region "C'tor and init"

    ''' <summary>
    ''' Sets only the tables assembly name used when tables are exported and imported.
    ''' </summary>
    Public Sub New()
        _tablesAssemblyName = "AC2000_Broiler"
    End Sub
    Public Sub New(ByVal _objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)
        Me.m_boolSaveAndLoadEnabeld = True
        ' Lock for ExportOverviewStatus, so the time, growth day and house mode are copied into
        ' one snapshot together.
        m_objOverviewStatusLock = New Object

        ' This preferences initiator is shared by every table the class creates, since each
        ' InitializeTable call receives it. The configuration, system-variable and comm-setting
        ' reads store empty house, vent and tunnel levels, pressure unit, sensor limit and min/max
        ' mode in it.
        Me.m_objTablesPreferencesInitiator = New AC2000TablesPreferencesInitiatorObj(_objCommincationMessageAssembly)

    End Sub
#End Region
#Region "Properties"

    'VELVONO PHASE 2
    '""""""""""""""
    'Get the name of the table assembly of the specific controller (AC2000/BREEDER/PLUS)
    'for the export/import tables functionality
    Public Property TblAssemblyName() As String
        Get
            ' Backing field is set to "AC2000_Broiler" by the parameterless constructor;
            ' TablesAssemblyName returns that text as a constant and does not use this property.
            Return _tablesAssemblyName
        End Get
        Set(ByVal value As String)
            _tablesAssemblyName = value
        End Set
    End Property
    Public Overrides ReadOnly Property HouseBroodingMode() As Byte
        '*********************************************************************************************
        Get
            ' Returns 4 while the configuration marks the house empty and 0 otherwise.
            ' m_enumEmptyHouse is written by the background configuration thread, so two reads
            ' within one cycle can differ.
            If m_enumEmptyHouse = YES_NO.YES Then
                Return 4
            Else
                Return 0
            End If
        End Get

    End Property
    '*********************************************************************************************
    Private ReadOnly Property HouseBroodingModeString(ByVal SelectedLanguage As Lang) As String
        '*********************************************************************************************
        Get
            ' Returns a language key rather than text; the SelectedLanguage argument does not
            ' change the result.
            If m_enumEmptyHouse = YES_NO.NO Then
                Return "LangKey_FullHouse"
            Else
                Return "LangKey_EmptyHouse"
            End If
        End Get

    End Property
#Region "MainScreen Properties"
    Public Overrides Property ControlType() As ControllerType
        Get
            Return m_enumControllerType
        End Get
        Set(ByVal value As ControllerType)
            ' Besides storing the type, the setter puts its name into the controller info and
            ' derives m_enumACType. PLUS and PLUS_FE map to AC2000PLUS; ETAF, EMEA and PLUS_FEP
            ' map to AC2000; the two breeder types map to BREEDER. Any other type leaves the
            ' previous value.
            m_enumControllerType = value
            m_structControllerInfo.strControllerType = value.ToString
            Select Case value
                Case ControllerType.AC2000_PLUS, ControllerType.AC2000_PLUS_FE
                    m_enumACType = AC2000Type.AC2000PLUS
                Case ControllerType.AC2000_ETAF, ControllerType.AC2000_EMEA, ControllerType.AC2000_PLUS_FEP
                    m_enumACType = AC2000Type.AC2000
                Case ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDERFE
                    m_enumACType = AC2000Type.BREEDER
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property MainScreen() As Object
        Get
            Return m_objMainScreen
        End Get
    End Property

    Public Overrides ReadOnly Property ExtendedControllerInfo As DalnoMex.ExtandControllerInfo
        Get
            ' A new object is built on every get, carrying only the length-unit key derived from
            ' the preferences initiator's LengthUnit.
            Dim objTempExtandControllerInfo As New ExtandControllerInfo
            objTempExtandControllerInfo.strLengthUnit = Utilities.LANG_KEY_METRIC_NONE_METRIC(Me.m_objTablesPreferencesInitiator.LengthUnit)
            Return objTempExtandControllerInfo
        End Get
    End Property

    Protected Overloads Overrides ReadOnly Property MetadataType As DataLoadingType
        Get
            ' Passed to clsControllerLayoutParser in LoadControllerLayout as the metadata loading
            ' type.
            Return DataLoadingType.XMLCurrentMemory
        End Get
    End Property

#End Region
#End Region
#Region "MainScreen Sub"
    '*********************************************************************************************
    Public Overrides Sub InitControlerSpecailMembers()
        '*********************************************************************************************

    End Sub
    '*********************************************************************************************
    Public Overrides Sub CreateMainScreenObject()
        '*********************************************************************************************
        m_objMainScreen = New AC2000_Broiler.MainScreen
    End Sub
    '*********************************************************************************************
    Public Overrides Function IsMainScreenObjectCreated() As Boolean
        '*********************************************************************************************
        Return Not IsNothing(m_objMainScreen)
    End Function
    '*********************************************************************************************
    Public Overrides Function ReadAndDisplayFastMainScreenData(ByVal TableObj As cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        '*********************************************************************************************

        Return MainScreenTableReadProcessStates.ProcessSucceeded

    End Function
    '*********************************************************************************************
    Public Overrides Function ReadAndDisplayMainScreenData(ByVal TableObj As cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        '*********************************************************************************************
        Dim boolProcessingSucceeded As ProtocolError
        ' Order of the cycle: read the main-screen table and map protocol errors to read states,
        ' start the configuration thread once, read flock number, time and alarms, then reset and
        ' refill the main-screen parameters and load them into the grid. Failures before the reset
        ' return an error state and leave the parameters untouched. An exception after the reset
        ' returns DisplayOldData.
        Dim objTempValue As Object

        Try
            'ReadMainScreen:
            '------------------------------------------------------------
            'Reading the Ac2000 main screen table in READ MODE:
            '------------------------------------------------------------
            boolProcessingSucceeded = m_objMainScreen.ReadMainScreen(ControlNumber, modGlobals.config_set.comm_set.ReloadProtocolConfig)

            'if we read the ac2000 main screen without a problem 
            'read the flock number and reset the controller running time counter
            Select Case boolProcessingSucceeded
                ' Only SUCCEEDED falls through to the rest of the method. CMD_TIMEOUT becomes
                ' NetworkError, and every code other than CMD_NOT_ALLOWED becomes UnKnownError.
                Case ProtocolError.SUCCEEDED
                    'do nothing, good return
                Case ProtocolError.CMD_TIMEOUT
                    Return MainScreenTableReadProcessStates.NetworkError
                Case ProtocolError.CMD_NOT_ALLOWED
                    Utilities.WriteErrorToFile("Ac2000Breeder", "ReadAndDisplayMainScreenData", Me.m_intControllerNumber, 0, _
                                               "Time out waiting for main screen request")
                    ' The numeric value of ProtocolError.CMD_NOT_ALLOWED is returned converted to
                    ' MainScreenTableReadProcessStates, so the caller receives whichever state has
                    ' that number.
                    Return CType(ProtocolError.CMD_NOT_ALLOWED, MainScreenTableReadProcessStates)
                Case Else
                    Return MainScreenTableReadProcessStates.UnKnownError
            End Select
        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl-AC2Bro", "ReadMainScreen", Me.ControlNumber, 0, ex.ToString)
            Return MainScreenTableReadProcessStates.UnKnownError
        End Try

        '---------------------------
        'Normal MainScreen
        'Broiler
        '---------------------------
        If Not _isLoadControllerConfigDataThreadRun Then
            ' The flag is set before the thread starts, so later cycles skip this block while the
            ' thread keeps polling the configuration table on its own.
            _isLoadControllerConfigDataThreadRun = True
            HandleLoadControllerConfigData()
        End If


        Try
            ' Flock number and time are stored in members before the alarm read. If the alarm read
            ' fails, the cycle stops before any parameter is reset, and the grid keeps its
            ' previous values.
            Me.ReadFlocknumberFromController()

            '---------------------------------
            'Read controller date and time:
            Me.ReadControllerTime()

            'Alarms:
            If Me.ReadAlaramsFromController(SelectedLanguage) = False Then
                Return MainScreenTableReadProcessStates.UnKnownError
            End If
            ' Empty when ReadControllerTime failed, since that method clears the member before
            ' reading.
            m_objMainScreen.Time = m_strControllerTime

            ' Cleared only after the main screen, flock, time and alarms were read in this cycle;
            ' a cycle that returns earlier leaves it set, so the next ReadMainScreen call receives
            ' it again.
            If (config_set.comm_set.ReloadProtocolConfig = True) Then config_set.comm_set.ReloadProtocolConfig = False

            ' Every value below comes from m_objMainScreen.MainScreen, so the raw read must be
            ' copied into memory before any of them is used.
            m_objMainScreen.CopyData(DataDirection.FromControllerToMemory)

            ' All parameters are reset before refilling, so a key that this cycle does not update
            ' shows its reset value rather than a stale one.
            Me.m_objMainScreenParametersManager.ResetAllParametersValues(Me.m_intControllerNumber)

            ' Depends on m_objAlarms holding the table read by ReadAlaramsFromController a few
            ' lines above.
            Me.load_alarm_value_to_main_screen_array()

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.GROWTH_DAY, m_objMainScreen.MainScreen.growth_day, Me.m_intControllerNumber)
            ' Growth day also goes into the shared preferences initiator, which tables created
            ' later receive through InitializeTable.
            Me.m_objTablesPreferencesInitiator.GrowthDay = m_objMainScreen.MainScreen.growth_day
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Time, Me.m_strControllerTime, Me.m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.House_Mode, CInt(HouseBroodingMode), Me.m_intControllerNumber)

            'Broiler ONLY ********************************************************
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Set_Temperature, m_objMainScreen.TempToView(m_objMainScreen.MainScreen.target / 100), Me.m_intControllerNumber)
            '************************************************************************
            'Breeder ONLY ********************************************************
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Heating_Temperatue, m_objMainScreen.TempToView(m_objMainScreen.MainScreen.heat_temp / 100), Me.m_intControllerNumber)
            ' Set, heating and cooling temperatures all arrive in hundredths: a raw 2350 becomes
            ' 23.5 before TempToView converts it for display.
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling_Temperatue, m_objMainScreen.TempToView(m_objMainScreen.MainScreen.cool_temp / 100), Me.m_intControllerNumber)
            '************************************************************************
            If ((Me.m_intControllerVerMajor >= 8) And (Me.m_intControllerVerMinor >= 12)) Then
                ' Firmware that passes both tests sends target humidity unscaled; other firmware
                ' sends tenths, so 650 becomes "65". Major and minor are tested separately, so
                ' 10.12 takes the unscaled branch and 9.3 takes the tenths branch.
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TARGET_HUMIDITY, Format(m_objMainScreen.MainScreen.target_humidity, "##0"), Me.m_intControllerNumber)
            Else
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TARGET_HUMIDITY, Format(m_objMainScreen.MainScreen.target_humidity / 10, "##0"), Me.m_intControllerNumber)
            End If

            ' Per-sensor temperatures exist from 8.12 on (any later major included); older
            ' firmware shows "N/A" for all six.
            If Me.m_intControllerVerMajor > 8 Or (Me.m_intControllerVerMajor = 8 And Me.m_intControllerVerMinor >= 12) Then
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_1, m_objMainScreen.MainScreen.TemperatureSensor_1, Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_2, m_objMainScreen.MainScreen.TemperatureSensor_2, Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_3, m_objMainScreen.MainScreen.TemperatureSensor_3, Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_4, m_objMainScreen.MainScreen.TemperatureSensor_4, Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_5, m_objMainScreen.MainScreen.TemperatureSensor_5, Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_6, m_objMainScreen.MainScreen.TemperatureSensor_6, Me.m_intControllerNumber)
            Else
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_1, "N/A", Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_2, "N/A", Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_3, "N/A", Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_4, "N/A", Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_5, "N/A", Me.m_intControllerNumber)
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_6, "N/A", Me.m_intControllerNumber)
            End If

            '-------------------------------------------------------------------------------------
            'Unit Pressure
            '-------------------------------------------------------------------------------------
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TARGET_PRESSURE_UNIT, "N/A", Me.m_intControllerNumber)
            ' Target pressure starts as the raw reading. For the controller types listed below it
            ' is converted according to firmware version, and for any other type the raw value is
            ' stored unchanged.
            objTempValue = Me.m_objMainScreen.MainScreen.target_pressure
            Select Case Me.ControlType
                Case ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDERFE, ControllerType.AC2000_ETAF, ControllerType.AC2000_EMEA, ControllerType.AC2000_PLUS_FEP, ControllerType.AC2000_PLUS, ControllerType.AC2000_PLUS_FE
                    ' Majors 0 to 7 use Pressure_Convert_AC2000. From major 8 on, the minor picks
                    ' the converter: 0 to 11 use PressureConvert_AC2000PLUS_SE with 1 as its
                    ' second argument, and 12 and up use PressureConvert_NEW_FOR_AC2000. For
                    ' example 7.15 takes the first, 8.5 the second and 8.12 the third.
                    Select Case Me.m_intControllerVerMajor
                        Case 0 To 7
                            objTempValue = Me.m_objMainScreen.Pressure_Convert_AC2000(objTempValue).ToString()
                        Case Else
                            Select Case Me.m_intControllerVerMinor
                                Case 0 To 11 'for versions 10.1 - 10.11:
                                    objTempValue = Me.m_objMainScreen.PressureConvert_AC2000PLUS_SE(objTempValue, 1).ToString()
                                Case Else
                                    objTempValue = Me.m_objMainScreen.PressureConvert_NEW_FOR_AC2000(objTempValue).ToString()
                            End Select
                    End Select
            End Select
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.TARGET_PRESSURE, objTempValue, Me.m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.House_Mode, CInt(HouseBroodingMode), Me.m_intControllerNumber)

            '       BREEDER & BROILER
            '----------------------------------------------------------------
            'Current Temp:
            'Temp. Process
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Vent_Mode, CInt(Me.m_objMainScreen.VentMode), Me.m_intControllerNumber)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Vent_Level, Me.m_objMainScreen.MainScreen.vent_level, Me.m_intControllerNumber)

            '                   BROILER
            '------------------------------------------------------------------------------
            'Current AVR temp:
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Average_Temperature, Me.m_objMainScreen.AvrageTemperature, Me.m_intControllerNumber)

            '---------------------------
            'Current Humidity:
            objTempValue = Me.m_objMainScreen.MainScreen.humidity
            ' Uses the same split as target humidity: inside humidity is stored raw, or divided by
            ' ten, so a raw 655 from older firmware becomes 65.5.
            If ((Me.m_intControllerVerMajor >= 8) And (Me.m_intControllerVerMinor >= 12)) Then
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Inside_Humidity, objTempValue, Me.m_intControllerNumber)
            Else
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Inside_Humidity, objTempValue / 10, Me.m_intControllerNumber)
            End If

            'Current Outdoor Temp:
            If (m_objMainScreen.MainScreen.temp_out < -2000) Then
                ' Readings below -2000 are shown as "---"; any other reading goes through
                ' TempToView_Int for display.
                objTempValue = "---"
            Else
                objTempValue = m_objMainScreen.MainScreen.temp_out
                objTempValue = Me.m_objMainScreen.TempToView_Int(objTempValue)
            End If

            If IsNumeric(objTempValue) Then
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Outside_Temperature, objTempValue, Me.m_intControllerNumber)
            Else
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Outside_Temperature, objTempValue, Me.m_intControllerNumber)

            End If

           
            '**************************************************************************
            'Name:      WIND CHILL
            'INPUT:    
            'OUTPUT:   REAL TEMPERATURE ! DONT NEED TO CONVERT TO °C measurment
            'LOG:      Need to check, first place Is going to say if °C/ °F 
            '----------------------------------------------
            If (Me.m_intControllerVerMinor >= 8) Then
                ' Wind chill is set only when the minor version is 8 or more, whatever the major;
                ' otherwise the key keeps its reset value. Readings below -2000 are replaced by
                ' "---" before TempToView_Int.
                If (m_objMainScreen.MainScreen.WindChill < -2000) Then objTempValue = "---" Else objTempValue = m_objMainScreen.MainScreen.WindChill
                objTempValue = Me.m_objMainScreen.TempToView_Int(objTempValue)
                If IsNumeric(objTempValue) Then
                    Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Wind_Chill_Temperature, objTempValue, Me.m_intControllerNumber)
                Else
                    Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Wind_Chill_Temperature, objTempValue, Me.m_intControllerNumber)
                End If
            End If

            '------------------------------------------------------------------------------------
            'Current Humidity Out:
            If ((Me.m_intControllerVerMajor >= 8) And (Me.m_intControllerVerMinor >= 12)) Then
                ' Uses the same version split with one decimal: a raw 655 from older firmware
                ' becomes "65.5".
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Outside_Humidity, Format(m_objMainScreen.MainScreen.humidity_out, "#0.0"), Me.m_intControllerNumber)
            Else
                Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Outside_Humidity, Format(m_objMainScreen.MainScreen.humidity_out / 10, "#0.0"), Me.m_intControllerNumber)
            End If

            'Current static pressure:
            'Pressure convertion
            '---------------------------------------------------------------
            objTempValue = Me.m_objMainScreen.MainScreen.static_pressure
            ' Static pressure goes through the same type and version cascade as target pressure
            ' above. The dashboard repeats this cascade for Static_Pressure and Room_Press_Target,
            ' so a change to the converters applies in four places.
            Select Case Me.ControlType
                Case ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDERFE, ControllerType.AC2000_ETAF, ControllerType.AC2000_EMEA, ControllerType.AC2000_PLUS_FEP, ControllerType.AC2000_PLUS, ControllerType.AC2000_PLUS_FE
                    Select Case Me.m_intControllerVerMajor
                        Case 0 To 7
                            objTempValue = Me.m_objMainScreen.Pressure_Convert_AC2000(objTempValue).ToString()
                        Case Else
                            Select Case Me.m_intControllerVerMinor
                                Case 0 To 11 'for versions 10.1 - 10.11:
                                    objTempValue = Me.m_objMainScreen.PressureConvert_AC2000PLUS_SE(objTempValue, 1).ToString()
                                Case Else
                                    objTempValue = Me.m_objMainScreen.PressureConvert_NEW_FOR_AC2000(objTempValue).ToString()
                            End Select
                    End Select
            End Select
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Static_Pressure, objTempValue, Me.m_intControllerNumber)
            Select Case Me.ControlType
                Case ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDERFE, ControllerType.AC2000_PLUS, ControllerType.AC2000_PLUS_FE
                    ' CO2 values are set only for breeder and PLUS types with minor version 11 or
                    ' more. A sensor value of -1 is shown as "---". In every other case both CO2
                    ' keys keep their reset values.
                    If Me.m_intControllerVerMinor >= 11 Then
                        If (Me.m_objMainScreen.MainScreen.CO2Sensor = -1) Then
                            objTempValue = "---"
                            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2, objTempValue, Me.m_intControllerNumber)
                        Else
                            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2, Me.m_objMainScreen.MainScreen.CO2Sensor, Me.m_intControllerNumber)
                        End If
                        Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2_Target, Me.m_objMainScreen.MainScreen.CO2Target, Me.m_intControllerNumber)
                    End If
            End Select

            '************WEIGHT*******************
            '----------------------------------------------------------
            '---------------------------------------------------------------------
            objTempValue = Me.m_objMainScreen.MainScreen.weight(0)
            ' Weights arrive in thousandths and are shown with three decimals: a weight(0) of 2345
            ' becomes "2.345". Index 0 feeds the average, 1 the male and 2 the female weight.
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.AVERAGE_WEIGHT, Format(objTempValue / 1000, "#0.000"), Me.m_intControllerNumber)
            objTempValue = Me.m_objMainScreen.MainScreen.weight(1)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Male_Weight, Format(objTempValue / 1000, "#0.000"), Me.m_intControllerNumber)

            objTempValue = Me.m_objMainScreen.MainScreen.weight(2)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Female_Weight, Format(objTempValue / 1000, "#0.000"), Me.m_intControllerNumber)


            '--------------------------------
            'Water Current Parts:
            '--------------------------------
            objTempValue = Me.m_objMainScreen.MainScreen.daily_water
            ' Water and feed totals are shown as whole numbers. Feed goes through CInt first,
            ' which rounds half to even, so 12.5 becomes 12.
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.DAILY_WATER, Format(objTempValue, "#####0"), Me.m_intControllerNumber)

            '--------------------------------
            'Food Current Parts:
            '--------------------------------
            objTempValue = CInt(Me.m_objMainScreen.MainScreen.daily_feed)
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.DAILY_FEED, Format(objTempValue, "#####0"), Me.m_intControllerNumber)

            '------------------------------------------------------------------------------------
            '------------------------------------------------------------------------------------
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Heaters, Utilities.LANG_KEY_ON_OFF(m_objMainScreen.MainScreen.heater), Me.m_intControllerNumber)

            ' Heater, cooling and fogger states are stored as on/off language keys from
            ' Utilities.LANG_KEY_ON_OFF, not as raw values.
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Cooling, Utilities.LANG_KEY_ON_OFF(m_objMainScreen.MainScreen.cooling), Me.m_intControllerNumber)

            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Foggers, Utilities.LANG_KEY_ON_OFF(m_objMainScreen.MainScreen.foggers), Me.m_intControllerNumber)

            ' Writes the refilled parameters into TableObj in the selected language; only after
            ' this does the method report new data.
            LoadMainScreenParametersToGrid(TableObj, SelectedLanguage)

            Return MainScreenTableReadProcessStates.AcceptNewDataFromController

        Catch Ex As Exception
            ' Any exception after the main-screen read is logged and DisplayOldData is returned;
            ' parameters already reset in this cycle are not restored.
            Utilities.WriteErrorToFile("cControl-AC2Bro", "ReadMainScreen", Me.ControlNumber, 0, Ex.ToString)
            Return MainScreenTableReadProcessStates.DisplayOldData
        End Try

    End Function
#End Region
#Region "MainScreen Device Group"
    ''' <summary>
    ''' Maps main-screen parameter keys to device group names. A single device gets one key; each
    ''' loop at the end assigns a run of consecutive keys to a multi-device group.
    ''' </summary>
    Public Overrides Sub SetGroupNameToDevices()
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.Heaters) = "Heat"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.RADIANT_LOW_ON_OFF) = "RadiantLow"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.RADIANT_HIGH_ON_OFF) = "RadiantHigh"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.TUNNEL_FAN_ON_OFF) = "TunnelFan"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.EXHAUST_FAN_ON_OFF) = "ExhaustFan"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.STIR_FAN_ON_OFF) = "StirFan"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.Cooling) = "Cooling"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.COOL_PAD_ON_OFF) = "CoolPad"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.Foggers) = "Fogger"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_MOTOR) = "Water"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.FEEDER_MOTOR) = "Feeding"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.AUGER_MOTOR) = "Auger"

        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_MAIN) = "WaterMain"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_BYPASS) = "WaterBypass"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_LINE) = "WaterLine"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_ON_DEMAND) = "WaterOnDemand"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.SVALVE_ON_OFF) = "S-Valve"
        '
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ATTIC_OPEN_ON_OFF) = "AtticOpen"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.LIGHT_ON_OFF) = "Lighting"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.EXTRA_RELAY1_ON_OFF) = "ExtraSystem"
        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.NEST_ON_OFF) = "NestOpen"


        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.LIGHT_DIMMER_LEVEL) = "LightDimmer"

        Me.m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ALARM_ON_OFF) = "Alarm"

        ' Group sizes come from m_objDevicesGroupsManager, so InitiateTablePreferences must have
        ' created it first. The enum keys after each first key must be consecutive: with a size of
        ' 3, TUNNEL_OPEN_1_ON_OFF to TUNNEL_OPEN_1_ON_OFF + 2 are mapped, and a size of 0 maps
        ' none.
        For intTempMainScreenParameter = MainScreenParametersKeys.TUNNEL_OPEN_1_ON_OFF To (MainScreenParametersKeys.TUNNEL_OPEN_1_ON_OFF + Me.m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen")) - 1
            Me.m_listMainScreenParameterToDeviceGroup(intTempMainScreenParameter) = "TunnelOpen"
        Next
        For intTempMainScreenParameter = MainScreenParametersKeys.CURTAIN_OPEN_1_ON_OFF To (MainScreenParametersKeys.CURTAIN_OPEN_1_ON_OFF + Me.m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen")) - 1
            Me.m_listMainScreenParameterToDeviceGroup(intTempMainScreenParameter) = "CurtainOpen"
        Next
        ' LIGHT_DIMMER_LEVEL was mapped above; this loop adds the per-relay dimmer level keys to
        ' the same group.
        For intTempMainScreenParameter = MainScreenParametersKeys.LIGHT_DIMMER_RELAY1_LEVEL To (MainScreenParametersKeys.LIGHT_DIMMER_RELAY1_LEVEL + Me.m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer")) - 1
            Me.m_listMainScreenParameterToDeviceGroup(intTempMainScreenParameter) = "LightDimmer"
        Next
        For intTempMainScreenParameter = MainScreenParametersKeys.INLET_OPEN_1_ON_OFF To (MainScreenParametersKeys.INLET_OPEN_1_ON_OFF + Me.m_objDevicesGroupsManager.MaxDevicesInGroup("InletOpen")) - 1
            Me.m_listMainScreenParameterToDeviceGroup(intTempMainScreenParameter) = "InletOpen"
        Next
        For intTempMainScreenParameter = MainScreenParametersKeys.ZONE_INLET_POS_1_ON_OFF To (MainScreenParametersKeys.ZONE_INLET_POS_1_ON_OFF + Me.m_objDevicesGroupsManager.MaxDevicesInGroup("ZoneInletOpen")) - 1
            Me.m_listMainScreenParameterToDeviceGroup(intTempMainScreenParameter) = "ZoneInletOpen"
        Next
    End Sub
#End Region

#Region "MainScreen related functions"

    ''' <summary>
    ''' Refreshes the base growth day and controller time with two separate controller reads. Each
    ''' read returns an empty string on failure, and CShort or CDate of an empty string raises an
    ''' exception, which this method passes to its caller.
    ''' </summary>
    Protected Overrides Sub UpdateOverviewStatusData()
        MyBase.GrowthDay = CShort(ReadControllerGrowthDay())
        Me.m_objTablesPreferencesInitiator.GrowthDay = MyBase.GrowthDay
        MyBase.m_controllerTime = CDate(ReadControllerTime())

    End Sub
    Protected m_objOverviewStatusLock As Object
    Public Overrides Function ExportOverviewStatus(ByVal SelectedLanguage As Lang) As clsOverviewStatus
        Dim objOverviewStatus As New clsOverviewStatus
        ' Copies the controller time field by field, the growth day and the house mode while
        ' holding the lock, so the snapshot is built as a whole. The values come from members and
        ' HouseBroodingMode; nothing is read from the controller here.
        SyncLock m_objOverviewStatusLock
            Dim objTempstructDT As New structDT
            objTempstructDT.Year = Me.ControllerTime.Year
            objTempstructDT.Month = Me.ControllerTime.Month
            objTempstructDT.Day = Me.ControllerTime.Day
            objTempstructDT.Hour = Me.ControllerTime.Hour
            objTempstructDT.Minute = Me.ControllerTime.Minute
            objOverviewStatus.ControllerDT = objTempstructDT
            objOverviewStatus.GrowthDay = Me.GrowthDay
            objOverviewStatus.HouseBoordingStatus = Convert.ToInt32(Me.HouseBroodingMode)
        End SyncLock
        Return objOverviewStatus

    End Function
#End Region
#Region "Dashboard"
    ''' <summary>
    ''' Returns a table object of the given class read from the controller, with its grid form in
    ''' OutTableData, or Nothing on any failure. With GetFromCacheIfAvaliable, a cached table for
    ''' the class's menu ID is tried first, and a fresh read replaces that cache entry. A menu ID of
    ''' -1 skips both cache lookup and cache update.
    ''' </summary>
    Private Function GetFullTableByClassType(ByVal TableType As Type, _
                                      ByRef OutTableData As datagridTable, _
                                      ByVal ReadRelatedTable As Boolean, _
                                      ByVal GetFromCacheIfAvaliable As Boolean) As cTable
        Dim sObjTypeName As String = TableType.Name
        Dim objInputTableObj As cTable
        Dim intTableID As Integer = MenuManager.GetMenuIDByClassName(sObjTypeName)
        Dim objProcessed As Boolean

        If (GetFromCacheIfAvaliable) AndAlso (Me.CacheTableManager IsNot Nothing) AndAlso (intTableID <> -1) Then
            objInputTableObj = Me.CacheTableManager.GetCacheMenuTableObjectIfAvailable(intTableID)
            If (objInputTableObj IsNot Nothing) Then
                OutTableData = New datagridTable
                OutTableData.Initialize(New DataTable)
                ' A cached table is used only if it converts to the grid; otherwise the method
                ' falls through to a full read.
                objProcessed = ConvertTableRawDataToGridView(objInputTableObj, False, OutTableData)
                If (objProcessed = True) Then
                    Return objInputTableObj
                End If
            End If
        End If

        ' The fresh path sets the same members as CreateMenuFromTableObj (history flag, requested
        ' table name, GUI data table), so a dashboard read changes state that the menu path also
        ' uses.
        objInputTableObj = Me.CreateTableObject(sObjTypeName)
        ' Related objects of the previous table are disposed before the new table is initialized
        ' with _TableRelatedObjectList.
        Utilities.DisposeObject(Me._TableRelatedObjectList)
        If objInputTableObj IsNot Nothing Then

            Me.m_boolRequestForHistoryTable = False

            Me.m_strRequestedTableMultiLanguageName = Me.m_strRequestedTableKeyName
            objInputTableObj.InitializeTable(Me.m_objTablesPreferencesInitiator, _TableRelatedObjectList)
            If (Me.m_dtDataForGUI Is Nothing) Then Me.m_dtDataForGUI = New DataTable
            Me.m_dtDataForGUI.TableName = TableType.Name
            Me.InitDataHolderObject(Me.m_dtDataForGUI)
            Me.PrepareToShowTable()
            ' History tables are handed to the history DB manager, which makes ReadTable load from
            ' it instead of the controller. Only the exact key "HistoryAlarms" also gets a fresh
            ' alarm holder.
            If ((objInputTableObj.IsHistoryTable = True) And (IsNothing(Me.m_objHistoryDBManager) = False)) Then
                Me.m_objHistoryDBManager.SetTable(objInputTableObj, objInputTableObj.TableName, objInputTableObj.TableName)
                Me.m_boolRequestForHistoryTable = True
                If (Me.m_strRequestedTableKeyName = "HistoryAlarms") Then
                    Me.m_objControllerAlarms = New cNetAlarm
                End If
                DirectCast(objInputTableObj, cHistoryTable).StartReadProcess()
                DirectCast(objInputTableObj, cHistoryTable).LogReadHistory = Me.m_boolLogReadHistory
            End If
            ' Tables whose size comes from the controller need GetCommandSize to succeed first;
            ' otherwise the method returns Nothing without reading.
            If (objInputTableObj.ReadTableSizeFromController = True) Then
                If (Me.GetCommandSize(objInputTableObj) = False) Then
                    Return Nothing
                End If
            End If
            If (Me.ReadTable(objInputTableObj) = True) Then
                ' When related tables are requested and the table has some, they must read as
                ' well; if that fails, the whole result is discarded.
                If (ReadRelatedTable = True) AndAlso (objInputTableObj.RelatedObjects IsNot Nothing) AndAlso (objInputTableObj.RelatedObjects.Count > 0) AndAlso (objInputTableObj.ReadRelatedTables = False) Then
                    'failed reading related table
                    Return Nothing
                End If
                ' The conversion fills m_dtObjTableData, and its table is copied into a new
                ' OutTableData. OutTableData is assigned only when both the read and the
                ' conversion succeeded.
                If (Me.ConvertTableRawDataToGridView(objInputTableObj, False, Nothing) = True) Then
                    OutTableData = New datagridTable
                    OutTableData.Initialize(New DataTable)
                    OutTableData.Copy(Me.m_dtObjTableData.TheDataTable)
                Else
                    'failed converting to grid
                    Return Nothing
                End If
            Else
                'read failed
                Return Nothing
            End If

            ' The old cache entry is removed before the fresh table is stored under the same menu
            ' ID.
            If (GetFromCacheIfAvaliable) AndAlso (intTableID <> -1) Then
                CacheTableManager.RemoveCachedMenu(intTableID)
                CacheTableManager.SetCacheMenuTableObject(intTableID, objInputTableObj)
            End If

            Return objInputTableObj

        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Overview rows are filled exactly as dashboard rows are.
    ''' </summary>
    Public Overrides Sub FillDashboard_OverviewInfoInRow(ByRef dataRow As System.Data.DataRow, _
                                          ByRef Alarms As System.Collections.Generic.List(Of clsAlarm), _
                                          listColumns As List(Of String), _
                                          DashboardUnits As DalnoMex.UnitsHolder)
        Call Me.FillDashboardInfoInRow(dataRow:=dataRow, Alarms:=Alarms, listColumns:=listColumns, DashboardUnits:=DashboardUnits)
    End Sub
    ''' <summary>
    ''' Fills each still-empty column of dataRow from the last main-screen read, then adds the
    ''' controller's current alarms to Alarms. Columns whose branch yields no value keep DBNull. A
    ''' column name that is not a DashboardHouseFields member makes Enum.Parse throw; the error is
    ''' logged for that column and the loop goes on.
    ''' </summary>
    Public Overrides Sub FillDashboardInfoInRow(ByRef dataRow As System.Data.DataRow, _
                                          ByRef Alarms As System.Collections.Generic.List(Of clsAlarm), _
                                          listColumns As List(Of String), _
                                          DashboardUnits As DalnoMex.UnitsHolder)
        Dim strValue As String
        Dim intTemp As Integer
        Dim objDashboardColumnValue As Object
        Dim objTempValue As Object
        ''
        For Each col In listColumns
            Try


                ' Columns already holding a value are skipped. Because of this, the pressure-alarm
                ' and bird-inventory helpers, which fill several columns at once, do not run again
                ' for their sibling columns after they have filled them.
                If IsDBNull(dataRow(col)) = False Then
                    Continue For
                End If


                ' strValue starts empty for each column and is written only if it ends up
                ' non-empty, so branches that set nothing leave the cell untouched.
                intTemp = -1
                strValue = String.Empty
                objDashboardColumnValue = System.Enum.Parse(GetType(DashboardHouseFields), col)
                ' Follows the main screen's CO2 rule: breeder and PLUS types with minor 11 or more
                ' give the sensor value or "---" for -1. Every other case ends with
                ' NULL_EMPTY_VAL.
                If (objDashboardColumnValue = DashboardHouseFields.CO2_Level) Then
                    Select Case Me.ControlType
                        Case ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDERFE, ControllerType.AC2000_PLUS, ControllerType.AC2000_PLUS_FE
                            If (Me.m_intControllerVerMinor >= 11) Then
                                If (Me.m_objMainScreen.MainScreen.CO2Sensor = -1) Then
                                    strValue = "---"
                                Else
                                    strValue = CStr(Me.m_objMainScreen.MainScreen.CO2Sensor)
                                End If
                            End If
                    End Select
                    If (String.IsNullOrEmpty(strValue)) Then strValue = NULL_EMPTY_VAL
                ElseIf (objDashboardColumnValue = DashboardHouseFields.CO2_Level_Target) Then
                    Select Case Me.ControlType
                        Case ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDERFE, ControllerType.AC2000_PLUS, ControllerType.AC2000_PLUS_FE
                            If (Me.m_intControllerVerMinor >= 11) Then
                                strValue = Me.m_objMainScreen.MainScreen.CO2Target
                            End If
                    End Select
                    If (String.IsNullOrEmpty(strValue)) Then strValue = NULL_EMPTY_VAL
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Humidity) Then
                    ' Uses the same humidity scaling as the main screen: raw when major and minor
                    ' pass both tests, tenths otherwise.
                    objTempValue = Me.m_objMainScreen.MainScreen.humidity
                    If ((Me.m_intControllerVerMajor >= 8) And (Me.m_intControllerVerMinor >= 12)) Then
                        strValue = objTempValue
                    Else
                        strValue = objTempValue / 10
                    End If
                    If (strValue = "- - -") Then strValue = 0
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Humidity_Target) Then
                    If ((Me.m_intControllerVerMajor >= 8) And (Me.m_intControllerVerMinor >= 12)) Then
                        strValue = Format(m_objMainScreen.MainScreen.target_humidity, "##0")
                    Else
                        strValue = Format(m_objMainScreen.MainScreen.target_humidity / 10, "##0")
                    End If

                ElseIf (objDashboardColumnValue = DashboardHouseFields.Inside_Temp) Then
                    ' Inside temperature uses avg_temp through TempToView_Int. The target uses the
                    ' hundredths value through TempToView, as on the main screen.
                    objTempValue = Me.m_objMainScreen.MainScreen.avg_temp
                    strValue = Me.m_objMainScreen.TempToView_Int(objTempValue)
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Inside_Temp_Target) Then
                    strValue = Me.m_objMainScreen.TempToView(m_objMainScreen.MainScreen.target / 100)
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Avg_In_Temp_sensor1) Then
                    objTempValue = Me.m_objMainScreen.MainScreen.inside_temp
                    strValue = Me.m_objMainScreen.TempToView_Int(objTempValue)
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Avg_In_Temp_sensor2) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Avg_In_Temp_sensor3) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Avg_In_Temp_sensor4) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Avg_In_Temp_sensor5) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Water_For_Day) Then
                    objTempValue = Me.m_objMainScreen.MainScreen.daily_water
                    strValue = Format(objTempValue, "#####0")
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Food_For_Day) Then
                    objTempValue = CInt(Me.m_objMainScreen.MainScreen.daily_feed)
                    strValue = Format(objTempValue, "#####0")
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Inside_Weight) Then
                    ' The average weight is written raw, without the division by 1000 used on the
                    ' main screen.
                    objTempValue = Me.m_objMainScreen.MainScreen.weight(0)
                    strValue = objTempValue
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Heat_Status) Then
                    strValue = Utilities.LANG_KEY_ON_OFF(m_objMainScreen.MainScreen.heater)
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Cool_Status) Then
                    ' Cool status is written as the raw value, while heat status goes through
                    ' LANG_KEY_ON_OFF.
                    strValue = Me.m_objMainScreen.MainScreen.cooling
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Tunnel_Level) Then
                    strValue = Me.m_objMainScreen.MainScreen.vent_level

                ElseIf (objDashboardColumnValue = DashboardHouseFields.Room_Pressure) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Room_Pressure_Target) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Room_Pressure_High_Alarm) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Room_Pressure_Low_Alarm) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Vent_Mode) Then
                    strValue = Me.m_objMainScreen.VentMode
                ElseIf (objDashboardColumnValue = DashboardHouseFields.CO2_Level_High_Alarm) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.CO2_Level_Low_Alarm) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Alarm_Heater) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.temp_Channel_Outside) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.HouseTemp_High_Alarm) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.HouseTemp_Low_Alarm) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.place_Feed_Inventory) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Humidity_High_Alarm) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Humidity_Low_Alarm) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Static_Pressure) Then
                    ' Same conversion as the main screen's static pressure: majors 0 to 7 use the
                    ' oldest converter, then minors 0 to 11 or 12 and up pick the converter. Other
                    ' controller types store the raw value.
                    objTempValue = Me.m_objMainScreen.MainScreen.static_pressure
                    Select Case Me.ControlType
                        Case ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDERFE, ControllerType.AC2000_ETAF, ControllerType.AC2000_EMEA, ControllerType.AC2000_PLUS_FEP, ControllerType.AC2000_PLUS, ControllerType.AC2000_PLUS_FE
                            Select Case Me.m_intControllerVerMajor
                                Case 0 To 7
                                    objTempValue = Me.m_objMainScreen.Pressure_Convert_AC2000(objTempValue).ToString()
                                Case Else
                                    Select Case Me.m_intControllerVerMinor
                                        Case 0 To 11 'for versions 10.1 - 10.11:
                                            objTempValue = Me.m_objMainScreen.PressureConvert_AC2000PLUS_SE(objTempValue, 1).ToString()
                                        Case Else
                                            objTempValue = Me.m_objMainScreen.PressureConvert_NEW_FOR_AC2000(objTempValue).ToString()
                                    End Select
                            End Select
                    End Select
                    strValue = objTempValue
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Room_Press_Target) Then
                    objTempValue = Me.m_objMainScreen.MainScreen.target_pressure
                    Select Case Me.ControlType
                        Case ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDERFE, ControllerType.AC2000_ETAF, ControllerType.AC2000_EMEA, ControllerType.AC2000_PLUS_FEP, ControllerType.AC2000_PLUS, ControllerType.AC2000_PLUS_FE
                            Select Case Me.m_intControllerVerMajor
                                Case 0 To 7
                                    objTempValue = Me.m_objMainScreen.Pressure_Convert_AC2000(objTempValue).ToString()
                                Case Else
                                    Select Case Me.m_intControllerVerMinor
                                        Case 0 To 11 'for versions 10.1 - 10.11:
                                            objTempValue = Me.m_objMainScreen.PressureConvert_AC2000PLUS_SE(objTempValue, 1).ToString()
                                        Case Else
                                            objTempValue = Me.m_objMainScreen.PressureConvert_NEW_FOR_AC2000(objTempValue).ToString()
                                    End Select
                            End Select
                    End Select
                    strValue = objTempValue
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Room_Press_High_Alarm) Then
                    ' The helper writes both pressure-alarm columns itself and leaves strValue
                    ' empty, so the write at the end of the loop does nothing for this column.
                    DashboardFillPressureAlarms(dataRow, DashboardUnits)
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Room_Press_Low_Alarm) Then
                    DashboardFillPressureAlarms(dataRow, DashboardUnits)
                ElseIf (objDashboardColumnValue = DashboardHouseFields.count_bird) Then
                    ' The helper writes the placed, dead and alive columns together. count_bird
                    ' also calls it, but count_bird is not among the columns it writes.
                    DashboardFillBirdsInventory(dataRow, DashboardUnits)
                ElseIf (objDashboardColumnValue = DashboardHouseFields.inventory_dead) Then
                    DashboardFillBirdsInventory(dataRow, DashboardUnits)
                ElseIf (objDashboardColumnValue = DashboardHouseFields.place_Bird_Inventory) Then
                    DashboardFillBirdsInventory(dataRow, DashboardUnits)
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Mortality) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.count_Alive) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Age_In_Days) Then
                    strValue = Me.m_objMainScreen.MainScreen.growth_day
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Age_In_Weeks) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Feed_FCR) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Poultry_Used_Area) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Stocking_Density) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Birds_In) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Birds_Inventory) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.Feed_Inventory) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.OutSide_Temp) Then
                ElseIf (objDashboardColumnValue = DashboardHouseFields.EggsInventory) Then
                Else
                    ' A column with no branch here is logged, and its cell keeps its current
                    ' value.
                    DalnoMex.Utilities.WriteLoggerFile("cControler_PlatinumPro", "FillDashboardInfoInRow", Me.m_intControllerNumber, 0, "[WEB] Controller is missing case for dashboard field '" & col & "'.")
                End If

                If Not String.IsNullOrEmpty(strValue) Then
                    dataRow.Item(col) = strValue
                End If
            Catch ex As Exception
                DalnoMex.Utilities.WriteErrorToFile("cControl_PlatinumPro", "FillDashboardInfoInRow", Me.m_intControllerNumber, 0, "Could not update dashboard row: " & ex.ToString())
            End Try
        Next

        Dim DataTable As New datagridTable
        Dim Networkalarm As New cNetAlarm
        ' After the columns, a separate alarm read supplies the alarm list. Each alarm is added
        ' with the controller number, -1, a zero TimeSpan, True and its message text. A failed
        ' read adds nothing.
        If (Me.ReadAlarmFromController(Networkalarm) = True) Then
            For i = 0 To Networkalarm.AlarmCount - 1
                Dim Alarm = Utilities.GetAlarmMessage(Networkalarm.AlarmCode(i), False)
                Dim oAlarm As New clsAlarm(Me.m_intControllerNumber, -1, New TimeSpan(0, 0, 0, 0), True, Alarm)
                Alarms.Add(oAlarm)
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Reads the ControlPressure table, from the cache when one is available, and copies its high
    ''' and low static-pressure alarm values into the row. If the table cannot be read, both columns
    ''' stay unchanged.
    ''' </summary>
    Private Sub DashboardFillPressureAlarms(ByRef dataRow As System.Data.DataRow, DashboardUnits As DalnoMex.UnitsHolder)
        Dim objTblPressure As New datagridTable
        Dim objTblResult As cTable
        objTblResult = Me.GetFullTableByClassType(GetType(ControlPressure), objTblPressure, True, True)
        If objTblResult Is Nothing Then
            Exit Sub
        End If

        dataRow(DashboardHouseFields.Room_Press_High_Alarm.ToString()) = DalnoMex.Utilities.GetValueFromGridByName(objTblPressure, "StaticPressure_High_Alarm")
        dataRow(DashboardHouseFields.Room_Press_Low_Alarm.ToString()) = DalnoMex.Utilities.GetValueFromGridByName(objTblPressure, "StaticPressure_Low_Alarm")
      
    End Sub

    ''' <summary>
    ''' Reads the BirdsInventory table and fills three columns from its row 0. With 20000 placed and
    ''' a count of 19500: placed is 20000, dead is 500, and alive is 19500 / 20000 * 100 = 97.5. The
    ''' / operator divides as Double, so a placed value of 0 gives NaN or Infinity rather than an
    ''' exception.
    ''' </summary>
    Private Sub DashboardFillBirdsInventory(ByRef dataRow As System.Data.DataRow, DashboardUnits As DalnoMex.UnitsHolder)
        Dim objTblBirdInven As New datagridTable
        Dim objTblResult As cTable
        objTblResult = Me.GetFullTableByClassType(GetType(BirdsInventory), objTblBirdInven, True, True)
        If objTblResult Is Nothing Then
            Exit Sub
        End If

        dataRow(DashboardHouseFields.place_Bird_Inventory.ToString()) = objTblBirdInven(0, "bird_inventory_birds_placed")
        dataRow(DashboardHouseFields.inventory_dead.ToString()) = objTblBirdInven(0, "bird_inventory_birds_placed") - objTblBirdInven(0, "bird_inventory_birdcount")
        dataRow(DashboardHouseFields.count_Alive.ToString()) = (CInt(objTblBirdInven(0, "bird_inventory_birdcount")) / CInt(objTblBirdInven(0, "bird_inventory_birds_placed"))) * 100

    End Sub

#End Region


#Region "Table"
#Region "Table Preferences"
    ''' <summary>
    ''' Runs the base setup, builds the devices groups manager from ControllersDevicesGroups.db in
    ''' DBFolder, and copies type, version and AC type into the preferences initiator. The number of
    ''' group IDs becomes TotalRelaysSupported. Errors are logged and not rethrown, so the steps
    ''' after a failing one are skipped.
    ''' </summary>
    Public Overrides Sub InitiateTablePreferences()
        Try

            'Create the devices group manager for the controller:
            MyBase.InitiateTablePreferences()
            Me.m_objDevicesGroupsManager = New DevicesGroupsManager.cDevicesGroupsManager(Me.m_enumControllerType, "", MyBase.ControllerInfo, DBFolder, "ControllersDevicesGroups.db", "")

            'Initiate the tables preferences for GUI:
            '--------------------------------------------------------
            Me.m_objTablesPreferencesInitiator.ControllerType = Me.m_enumControllerType
            Me.m_objTablesPreferencesInitiator.ControllerVersionMinor = Me.m_intControllerVerMinor
            Me.m_objTablesPreferencesInitiator.ControllerVersionMajor = Me.m_intControllerVerMajor
            Me.m_objTablesPreferencesInitiator.ControllerVersionRevision = Me.m_intControllerVerRevision

            Me.m_objTablesPreferencesInitiator.ACType = Me.m_enumACType
            Me.m_objTablesPreferencesInitiator.TotalRelaysSupported = Me.m_objDevicesGroupsManager.GetAllGroupID.Count
        Catch ex As Exception
            Utilities.WriteErrorToFile("Controller_AC2000", "InitiateTablePreferences", Me.m_intControllerNumber, 0, _
                                ex.ToString)
        End Try
    End Sub
#End Region

#Region "Layout setup"
    ''' <summary>
    ''' Builds the menu and class definitions from the metadata folder under the executing
    ''' assembly's directory. Returns True once the parser produces a menu with at least one
    ''' submenu. An empty menu raises an exception, which is logged, and the method returns False;
    ''' members assigned before that point keep their new values.
    ''' </summary>
    Public Overrides Function LoadControllerLayout() As Boolean
        Dim strControllerLayoutFilePath As String
        Try
            Dim enumLayoutControllerType As ControllerType = Me.m_enumControllerType

            ' CodeBase is a URI, so Uri.LocalPath turns it into a file path before
            ' Path.GetDirectoryName takes its folder.
            Dim executingAssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase
            Dim executingAssemblyLocation As String = New System.Uri(executingAssemblyName).LocalPath
            Dim directoryOfExecutingAssembly As String = System.IO.Path.GetDirectoryName(executingAssemblyLocation)

            If Not directoryOfExecutingAssembly Is Nothing Then
                strControllerLayoutFilePath = System.IO.Path.Combine(directoryOfExecutingAssembly, "Data\\Setting\\Metadata")
            End If

            'If there is no difference between softwhere version for 2.34 C / 2.34 E013/E016 so lets the softwhere recognize by the memory version
            If (CInt(enumLayoutControllerType) > 1100) And (CInt(enumLayoutControllerType) < 1121) And (Me.m_intControllerMemoryVersion > 0) Then
                enumLayoutControllerType = ControllerType.PlatinumPro_CO2
            End If


            ' The parser receives the controller type and version, the metadata folder with a
            ' trailing separator, the name "AC2000", MetadataType, and IsTablesCanBeDispaly as a
            ' Func(Of String, String) callback.
            Me.m_objControllerLayout = New clsControllerLayoutParser(Me.m_enumControllerType, _
                                                                     0, _
                                                                     Me.m_intControllerVerMajor, _
                                                                     Me.m_intControllerVerMinor, _
                                                                     Me.LevelControl, _
                                                                     New System.IO.DirectoryInfo(strControllerLayoutFilePath + "\"), _
                                                                     "AC2000", _
                                                                     Me.MetadataType, _
                                                                     Nothing, _
                                                                     0, _
                                                                     Nothing, _
                                                                     New Func(Of String, String)(AddressOf Me.IsTablesCanBeDispaly), _
                                                                     Nothing, _
                                                                     False, _
                                                                     Nothing, _
                                                                     Nothing, _
                                                                     False)


            Me.m_objMenu = Me.m_objControllerLayout.ExportMenu

            If (Me.m_objMenu.SubMenus.Count = 0) Then
                Throw New Exception("Couldn't build menu for the controller")
            End If

            'Restructure 2013: we need ALL tables preferences
            Me.m_objTablesPreferencesInitiator.AllTablesMetadata = MDTTable

            If Me.m_objMenu IsNot Nothing Then
                Me.m_structControllerInfo.TheMenu = Me.m_objMenu
            End If

            ' Built from the parser's class definitions; CreateMenuFromTableObj later asks it for
            ' each menu's related class names.
            Me.m_objMenuManager = New clsMenuManager( _
                Me.m_objControllerLayout.ExportClassesDefinition _
                )

            Return True

        Catch ex As System.Exception
            Utilities.WriteErrorToFile("cController", "LoadControllerLayout", Me.m_intControllerNumber, 0, String.Format("Couldn't load controller menu layout for controller #{0}:", Me.m_intControllerNumber) & ex.Message)
        End Try
        Return False

    End Function

#End Region

    ''' <summary>
    ''' Mortality under the MANAGEMENT menu counts as history-based unless both version tests pass.
    ''' So 8.7 returns False, while 8.5 returns True, and so does 9.3 because minor 3 fails the
    ''' minor test. Poultry Count, Egg Inventory and Animal Count always return True; every other
    ''' key returns False.
    ''' </summary>
    Private Function RequestedTableIsManagementTableBasedOnHistoryTable(ByVal MenuName As String, _
        ByVal RequestedTableKey As String) As Boolean

        If ((RequestedTableKey = "Mortality") And (MenuName = "MANAGEMENT")) Then
            If ((Me.ControllerInfo.ControllerVersionMajor >= 8) And (Me.ControllerInfo.ControllerVersionMinor >= 7)) Then
                Return False
            Else
                Return True
            End If
        ElseIf (RequestedTableKey = "Poultry Count") Or (RequestedTableKey = "Egg Inventory") Or (RequestedTableKey = "Animal Count") Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Accepts any menu, key and name and returns DoneSuccessfuly without touching the controller
    ''' or any member.
    ''' </summary>
    Public Overrides Function SetReferenceToRequestedControllerTable(ByVal MenuName As String, ByVal RequestedTableKey As String, _
                ByVal RequestedTableName As String) As ReadWriteTablesStates
        ' we need to check here on the requested table:
        '---------------------------------------------------------------
        ' -> if its real table then return like the specific controller
        ' -> if not then follow the special non-standart algorithm???
        ' so first check here:
        '-----------------------------------------------------------------

        Return ReadWriteTablesStates.DoneSuccessfuly

    End Function

    Private Enum ManagementTableBasedOnHistoryTable
        Mortaliry
        PoultryCount
        Eggs
        AnimalCount
    End Enum

#End Region


#Region "Info functions"

    ''' <summary>
    ''' A successful read updates the flock number member. After a failed read the previous member
    ''' value is returned, and after an exception 0 is returned while the member keeps its value.
    ''' </summary>
    Public Overrides Function ReadFlocknumberFromController() As Integer

        Try
            'Reads the flock number from the management flock number table in pictree and updates
            'the flock number member. The table value saved on the class of the controller, and flock number
            'must be read during initialization and on every read cycle of the main screen data.
            'also update the misutilities flock number member.

            Dim ManagementFlockNumberTableObj As New ManagementFlockNumber
            ManagementFlockNumberTableObj.InitializeTable(Me.m_objTablesPreferencesInitiator)
            If ManagementFlockNumberTableObj.ReadData(Me.m_intControllerNumber) = True Then
                ManagementFlockNumberTableObj.CopyData(DataDirection.FromControllerToMemory)
                Me.m_intFlockNumber = ManagementFlockNumberTableObj.Flock
            End If

            Return Me.m_intFlockNumber
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController_AC2000Broiler", "ReadFlocknumberFromController", Me.m_intControllerNumber, 0, _
            ex.ToString)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' The shared m_strControllerTime is emptied first, so an empty return means the read failed.
    ''' </summary>
    Public Function ReadControllerTime() As String
        Dim oAcTimeTable As New ACTimeTable
        m_strControllerTime = ""
        Call oAcTimeTable.InitializeTable(Me.m_objTablesPreferencesInitiator)

        If oAcTimeTable.ReadData(m_intControllerNumber) = True Then
            oAcTimeTable.CopyData(DataDirection.FromControllerToMemory)
            m_strControllerTime = oAcTimeTable.FotmatedTime
        End If
        Return m_strControllerTime
    End Function

    ''' <summary>
    ''' Returns the growth day as text, or an empty string when the read fails;
    ''' UpdateOverviewStatusData converts it to Short.
    ''' </summary>
    Public Function ReadControllerGrowthDay() As String
        Dim oACGrowthDay As New ACGrowthDay
        m_strControllerGrowthDay = ""
        Call oACGrowthDay.InitializeTable(Me.m_objTablesPreferencesInitiator)

        If oACGrowthDay.ReadData(m_intControllerNumber) = True Then
            oACGrowthDay.CopyData(DataDirection.FromControllerToMemory)
            m_strControllerGrowthDay = CStr(oACGrowthDay.GrowthDay)
        End If
        Return m_strControllerGrowthDay
    End Function

    ''' <summary>
    ''' A constant; it does not use _tablesAssemblyName or TblAssemblyName.
    ''' </summary>
    Public Overrides Function TablesAssemblyName() As String
        Return "AC2000_Broiler"
    End Function

#End Region

#Region "Alarms"
    ''' <summary>
    ''' An empty house sets Alarm to False and returns before CheckAlarm. Otherwise NORMAL sets
    ''' False and ALARM sets True, and any other global status leaves the value from the cycle's
    ''' reset. m_objAlarms must already hold this cycle's alarm read.
    ''' </summary>
    Protected Sub load_alarm_value_to_main_screen_array()

        If (Me.m_enumEmptyHouse = YES_NO.YES) Then
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Alarm, False, Me.m_intControllerNumber)
            Exit Sub
        End If

        ' CheckAlarm runs on the net alarm data after this, only for a house that is not empty.
        If ((Me.m_objAlarms.Global_Alarm_Status = Alarm_Status.NORMAL) Or (Me.m_enumEmptyHouse = YES_NO.YES)) Then
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Alarm, False, Me.m_intControllerNumber)
        ElseIf (Me.m_objAlarms.Global_Alarm_Status = Alarm_Status.ALARM) Then
            Me.m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Alarm, True, Me.m_intControllerNumber)
        End If

        'Call AVG Temperature alarm calculation
        Me.CheckAlarm(Me.m_objAlarms.NetAlarm)


    End Sub

    ''' <summary>
    ''' Replaces m_objAlarms with a fresh alarm table. Returns True only when ReadAlarm succeeded
    ''' and the data was copied into memory. A failed read or an exception returns False, and
    ''' m_objAlarms then holds the new, unread table.
    ''' </summary>
    Protected Function ReadAlaramsFromController(ByVal SelectedLanguage As Boolean)
        Try
            Me.m_objAlarms = New NetAlarm

            Call m_objAlarms.InitializeTable(Me.m_objTablesPreferencesInitiator)
            If m_objAlarms.ReadAlarm(Me.m_intControllerNumber) = True Then
                Me.m_objAlarms.CopyData(DataDirection.FromControllerToMemory)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl_AC2000", "ReadAlaramsFromController", Me.ControlNumber, 0, ex.ToString)
            Return False
        End Try
    End Function
#End Region
#Region "Load Controller Config Data"
    ''' <summary>
    ''' preform ReceiveOnce when controller is created
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ReceiveOnce()
        MyBase.ReceiveOnce()

        ' Each step below stores its result in m_boolLoadConfigProcessSucceded, and the chain
        ' stops at the first failure. So comm settings are read only after the pressure unit, and
        ' the flock check and relay layout run only after both succeed.
        If (m_boolLoadConfigProcessSucceded = True) Then
            Me.GetControllerPressureUnit()
            If (m_boolLoadConfigProcessSucceded = True) Then
                Me.GetControllerCommSettingData()
                If (m_boolLoadConfigProcessSucceded = True) Then
                    Call Me.CheckFlockNumber()
                    Me.LoadRelaysLayout()
                    ' The flag ends True even if CheckFlockNumber or LoadRelaysLayout failed;
                    ' LoadRelaysLayout logs its errors without changing the flag.
                    m_boolLoadConfigProcessSucceded = True
                End If
            End If
        End If
    End Sub

    Protected Sub HandleLoadControllerConfigData()
        _loadControllerConfigDataThread = New Thread(AddressOf Me.LoadControllerConfigData)
        ' A background thread does not keep the process alive, so the minute-long sleep in its
        ' loop cannot hold up shutdown.
        _loadControllerConfigDataThread.IsBackground = True
        _loadControllerConfigDataThread.Start()
    End Sub

    Public Overrides Sub StopLoadControllerConfigDataThread()
        Try
            If (_loadControllerConfigDataThread IsNot Nothing) AndAlso (_loadControllerConfigDataThread.IsAlive) Then
                ' Abort ends the polling loop by raising ThreadAbortException in that thread;
                ' exceptions from this call are logged. The run flag is left as it is.
                _loadControllerConfigDataThread.Abort()
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "StopLoadControllerConfigDataThread", Me.m_intControllerNumber, 0, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Configuration polling loop: while the run flag holds, read the configuration table, copy
    ''' empty-house, vent-level and tunnel-level settings into members and the preferences
    ''' initiator, then sleep one minute. The first failed read ends the loop and leaves
    ''' m_boolLoadConfigProcessSucceded False.
    ''' </summary>
    Protected Sub LoadControllerConfigData()
        Dim config As Configuration

        While (_isLoadControllerConfigDataThreadRun)
            config = New Configuration
            config.InitializeTable(Me.m_objTablesPreferencesInitiator)
            ' This is the same success flag that ReceiveOnce chains on, so this thread overwrites
            ' it with each poll result.
            m_boolLoadConfigProcessSucceded = config.ReadData(Me.ControlNumber)
            If m_boolLoadConfigProcessSucceded Then
                config.CopyData(DataDirection.FromControllerToMemory)
                ' m_enumEmptyHouse drives HouseBroodingMode and the main-screen Alarm parameter,
                ' which are read on the main-screen path while this thread writes them.
                Me.m_enumEmptyHouse = config.EmptyHouse
                Me.m_objTablesPreferencesInitiator.VentLevel = CInt(config.Levels)
                Me.m_objTablesPreferencesInitiator.TunnelLevel = CInt(config.TunnelsLevel)
                Me.m_objTablesPreferencesInitiator.EmptyHouse = config.EmptyHouse
            Else
                Exit While
            End If

            Thread.Sleep(LoadControllerConfigDataInterval)
        End While
    End Sub

    ''' <summary>
    ''' Reads installation system variables and, on success, stores the pressure unit in the
    ''' preferences initiator. The outcome is left in m_boolLoadConfigProcessSucceded for
    ''' ReceiveOnce's chain.
    ''' </summary>
    Private Sub GetControllerPressureUnit()
        Dim oInstSystemVars As New InstSystemVariables
        Call oInstSystemVars.InitializeTable(Me.m_objTablesPreferencesInitiator)
        m_boolLoadConfigProcessSucceded = oInstSystemVars.ReadData(Me.ControlNumber)
        If m_boolLoadConfigProcessSucceded Then
            oInstSystemVars.CopyData(DataDirection.FromControllerToMemory)
            Me.m_objTablesPreferencesInitiator.PressureUnit = oInstSystemVars.PressureUnitValue
        End If
    End Sub

    ''' <summary>
    ''' Reads communication settings. Major 8 and up always get the TwoToThirtyC sensor limit, ETAF
    ''' and EMEA below 8 take the controller's own default, and any other type keeps the previous
    ''' limit. MinMaxMode is copied and logged whenever the read succeeds.
    ''' </summary>
    Private Sub GetControllerCommSettingData()
        Dim commSetting As New AC2000_Broiler.CommSetting()

        commSetting.InitializeTable(Me.m_objTablesPreferencesInitiator)
        m_boolLoadConfigProcessSucceded = commSetting.ReadData(Me.ControlNumber)
        If m_boolLoadConfigProcessSucceded Then
            commSetting.CopyData(DataDirection.FromControllerToMemory)
            If (Me.m_intControllerVerMajor >= 8) Then
                Me.m_objTablesPreferencesInitiator.SensorTemperatureLimit = AC2000_Broiler.SensorsTemperatureLimits.TwoToThirtyC
            ElseIf (Me.ControlType = ControllerType.AC2000_ETAF) Or (Me.ControlType = ControllerType.AC2000_EMEA) Then
                Me.m_objTablesPreferencesInitiator.SensorTemperatureLimit = commSetting.DefSensorTemperatureLimit
            End If
            Me.m_objTablesPreferencesInitiator.MinMaxMode = commSetting.DefMinMax

            Utilities.WriteLoggerFile("cController_AC2000Broiler-ReceiveOnce", "GetControllerCommSettingData", Me.m_intControllerNumber, 0, "Mi / Max Mode: " & Me.m_objTablesPreferencesInitiator.MinMaxMode.ToString())
        End If

    End Sub

    Private Sub LoadSensorsLayout()
        Dim oInstRelay As New InstRelayLayout
        Try
            oInstRelay.InitializeTable(Me.m_objTablesPreferencesInitiator)
            oInstRelay.ReadData(Me.ControlNumber)
            oInstRelay.CopyData(DataDirection.FromControllerToMemory)
            m_listIntRelaysLayout.AddRange(oInstRelay.InstalledRelaysFuncs)
        Catch exc As Exception
            Utilities.WriteErrorToFile("AC2000_Broiler", "LoadRelaysLayout", Me.m_intControllerNumber, 0, exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the installed relay layout and appends its relay functions to m_listIntRelaysLayout.
    ''' An exception is logged, and the list keeps whatever was already added.
    ''' </summary>
    Private Sub LoadRelaysLayout()
        Dim oInstRelay As New InstRelayLayout
        Try
            oInstRelay.InitializeTable(Me.m_objTablesPreferencesInitiator)
            oInstRelay.ReadData(Me.ControlNumber)
            oInstRelay.CopyData(DataDirection.FromControllerToMemory)
            m_listIntRelaysLayout.AddRange(oInstRelay.InstalledRelaysFuncs)
        Catch exc As Exception
            Utilities.WriteErrorToFile("AC2000_Broiler", "LoadRelaysLayout", Me.m_intControllerNumber, 0, exc.ToString)
        End Try

    End Sub

#End Region
#Region "Old Code"
    ''' <summary>
    ''' Returns an empty name for every group ID.
    ''' </summary>
    Public Overrides Function GetDeviceGroupName(ByVal GroupId As Byte) As String
        Return ""
    End Function

    ''' <summary>
    ''' Combines two checks into one option. Setup only gives Tunnel_Temp_Vent_setups, relays only
    ''' gives Relay_Setup_5Rows, both give All_Option, and neither leaves 0.
    ''' </summary>
    Public Overrides Function ValidTOTransmitTableToOtherController(table As cTable) As SendToAllOptions
        Dim Option_ As SendToAllOptions = 0

        If (TableWithSetup(table)) Then
            Option_ = SendToAllOptions.Tunnel_Temp_Vent_setups
        End If
        If (TableWithRelays(table)) Then
            Option_ = IIf(Option_ = SendToAllOptions.Tunnel_Temp_Vent_setups, SendToAllOptions.All_Option, SendToAllOptions.Relay_Setup_5Rows)
        End If
        Return Option_
    End Function
#End Region
#Region "Menu Manager"
    '*********************************************************************************************
    Protected Overrides Function CreateMenuFromTableObj(ByRef TableObj As cTable, ByVal MenuID As Integer) As Boolean
        '*********************************************************************************************
        Try
            ' Related objects of the previous menu are disposed first; a Nothing table then
            ' returns False before any other member changes.
            Utilities.DisposeObject(Me._TableRelatedObjectList)
            If TableObj Is Nothing Then
                Return False
            End If

            Me.m_boolRequestForHistoryTable = False
            ' History mode is switched off and the related list emptied before the new menu's
            ' tables are added. ReadTable therefore reads from the controller unless this menu's
            ' table turns out to be a history table.
            Me.ClearTableRelatedObjectsList()
            ' The menu's further classes are the tables its table reads with; each is created as
            ' the menu's table is and handed on to it.
            For Each strClassName As String In Me.m_objMenuManager.MenuRelatedClassNames(MenuID)
                Dim objRelatedTable As cTable = Me.CreateTableObject(strClassName)
                objRelatedTable.InitializeTable(Me.m_objTablesPreferencesInitiator)
                _TableRelatedObjectList.Add(objRelatedTable)
            Next
            Me.m_strRequestedTableMultiLanguageName = Me.m_strRequestedTableKeyName

            ' The related tables were initialized without a related list; only the menu's own
            ' table receives the list built above.
            TableObj.InitializeTable(Me.m_objTablesPreferencesInitiator, _TableRelatedObjectList)
            Me.PrepareToShowTable()

            If ((TableObj.IsHistoryTable = True) And (IsNothing(Me.m_objHistoryDBManager) = False)) Then
                Me.m_objHistoryDBManager.SetTable(TableObj, TableObj.TableName, TableObj.TableName)
                Me.m_boolRequestForHistoryTable = True
                ' This path gives a fresh alarm holder to keys starting with "NewHistoryAlarm",
                ' while GetFullTableByClassType checks for the exact key "HistoryAlarms".
                If (Me.m_strRequestedTableKeyName.StartsWith("NewHistoryAlarm")) Then
                    Me.m_objControllerAlarms = New cNetAlarm
                End If

                DirectCast(TableObj, cHistoryTable).StartReadProcess()
                DirectCast(TableObj, cHistoryTable).LogReadHistory = Me.m_boolLogReadHistory

            End If

            Return True

        Catch ex As Exception
            Utilities.WriteErrorToFile("cControlAC2000_Broiler", "CreateMenuFromTableObj", Me.m_intControllerNumber, 0, ex.ToString())

        End Try

        ' Reached only after an exception; the error has been logged, and the menu is reported as
        ' not created.
        Return False

    End Function

    '*********************************************************************************************
    Public Overrides Function ReadTable(ByVal TableObj As cTable) As Boolean
        '*********************************************************************************************

        If ((Me.m_boolRequestForHistoryTable = True) And (IsNothing(Me.m_objHistoryDBManager) = False)) Then

            ' History tables are loaded by the history DB manager that CreateMenuFromTableObj or
            ' GetFullTableByClassType set up; TableObj is not passed to it. On error, the
            ' description of the last recorded error becomes m_strLastTableError.
            Me.m_objHistoryDBManager.LoadHistoryTable()
            If Me.m_objHistoryDBManager.ErrorExist = True Then
                Me.m_strLastTableError = Me.m_objHistoryDBManager.Errors(Me.m_objHistoryDBManager.Errors.Count - 1).ErrorDescription
                Return False
            Else
                Return True
            End If
        Else
            ' Any table not routed to the history DB manager is read through the base class.
            Return MyBase.ReadTable(TableObj)
        End If

    End Function


#End Region

End Class
