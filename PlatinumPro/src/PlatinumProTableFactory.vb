' Turns a menu name and a screen name into a new cTable object for that configuration screen. The
' constructor stores the controller type and memory version, then fills a SortedList once, mapping
' each "[MENU]->Screen" key to a parameterless creator method of this instance. CreateTable builds
' the key, clears the shared m_objTable field, runs the matching creator and returns what that
' creator stored there. Some creators always build one class, while others pick a class by
' controller type or by a memory version threshold such as 0 to 3, 15 or 22, read from the fields
' when they run. Every table a creator stores comes from a New, so separate calls never hand back
' the same object.
Imports DalnoMex
Imports SolnoLio
Imports ControllerConfiguration

''' <summary>
''' Maps "[MENU]-&gt;Screen" keys to creator methods that each build one cTable. Most creators
''' always build the same class. Some choose by m_enumPaltinumType or m_intMemoryVersion, and those
''' fields must be set before CreateTable is called.
''' </summary>
Public Class PlatinumProTableFactory
    ''' <summary>
    ''' Read each time a type-dependent creator runs. Values not named in a Select Case fall to its
    ''' Case Else where one exists.
    ''' </summary>
    Private m_enumPaltinumType As ControllerType
    ''' <summary>
    ''' Upper-cased copy of the last menu name passed to CreateTable. It and the next two fields
    ''' keep the last request's values after the call returns, and only CreateTable writes them.
    ''' </summary>
    Private m_strMenuName As String
    ''' <summary>
    ''' Screen name exactly as passed, with no trimming or case change. It must therefore match the
    ''' text after "-&gt;" in a registered key character for character.
    ''' </summary>
    Private m_strRequestedTableName As String
    ''' <summary>
    ''' Full lookup key of the last request, such as "[DEVICE]-&gt;Cool Pad". CreateTable uses it
    ''' for both the ContainsKey test and the indexer lookup.
    ''' </summary>
    Private m_strTableKeyName As String
    ''' <summary>
    ''' Hand-off slot between CreateTable and the creators. Each creator assigns its new table here,
    ''' and CreateTable clears it before the lookup and returns it afterwards.
    ''' </summary>
    Private m_objTable As cTable

    ''' <summary>
    ''' Key is "[MENU]-&gt;Screen". Value is a parameterless creator that stores its result in
    ''' m_objTable.
    ''' </summary>
    Private m_objTablesMenusFunctions As SortedList(Of String, Action)
    ''' <summary>
    ''' Read each time a version-dependent creator runs, so a new value takes effect on the next
    ''' CreateTable without rebuilding the creator list.
    ''' </summary>
    Protected m_intMemoryVersion As Short

    ''' <summary>
    ''' Both values are stored before the creator list is filled. Registration only records method
    ''' references, though, so no creator reads them here. They are read later, each time
    ''' CreateTable runs a creator.
    ''' </summary>
    Public Sub New(PlatinumType As ControllerType, MemoryVersion As Short)
        m_enumPaltinumType = PlatinumType
        m_intMemoryVersion = MemoryVersion
        ' A fresh list for each instance. The AddressOf delegates added to it are bound to this
        ' instance, so the creators read and write this instance's fields and no other.
        m_objTablesMenusFunctions = New SortedList(Of String, Action)
        ' Runs once per instance, from the constructor only, so the Add calls start on an empty
        ' list and only a key repeated inside the registration helpers can collide.
        SetTablesMenuFunctionsPointers()
    End Sub

    ''' <summary>
    ''' Builds the lookup key from both names and runs the matching creator. Returns Nothing when no
    ''' creator is registered for the key. Only the menu name is upper-cased, so the screen name
    ''' must match the registered text exactly, including case and spaces. Example: MenuName
    ''' "control" with TableKeyName "Static Pressure" gives the key "[CONTROL]-&gt;Static Pressure".
    ''' A Nothing MenuName throws on ToUpper.
    ''' </summary>
    Public Function CreateTable(MenuName As String, TableKeyName As String) As cTable
        ' ToUpper with no argument follows the current culture. Example: "device" becomes "DEVICE"
        ' and matches the registered "[DEVICE]" prefix.
        m_strMenuName = MenuName.ToUpper
        m_strRequestedTableName = TableKeyName
        ' Neither part is trimmed, so " control" gives "[ CONTROL]->..." and finds no creator. A
        ' Nothing TableKeyName joins as an empty string, which gives a key such as "[DEVICE]->"
        ' that is not registered. Example: "hot key" with "StirFan" gives "[HOT KEY]->StirFan",
        ' and the space inside the brackets is part of the key.
        m_strTableKeyName = "[" & m_strMenuName & "]" & "->" & m_strRequestedTableName
        ' Clearing first keeps a table from an earlier call from being returned when the key is
        ' unknown.
        m_objTable = Nothing
        ' Creators hand their result back only through m_objTable, so two calls must not run at
        ' the same time on one instance.
        If (m_objTablesMenusFunctions.ContainsKey(m_strTableKeyName)) Then
            ' The creator runs synchronously before the Return. If a table constructor throws, the
            ' exception leaves CreateTable and m_objTable stays Nothing, because the assignment
            ' never happened.
            m_objTablesMenusFunctions(m_strTableKeyName).Invoke()
        End If
        ' Nothing comes back both for an unregistered key and for a registered creator that leaves
        ' m_objTable unassigned, so callers need a Nothing check before using the result.
        Return m_objTable
    End Function
    ''' <summary>
    ''' Fills the key-to-creator list. SortedList.Add throws ArgumentException when a key is already
    ''' present, so this must run only once per list and every key below must be unique. The same
    ''' screen name under two menus is allowed because the menu is part of the key. For example,
    ''' "[CONTROL]-&gt;Static Pressure" and "[TEST]-&gt;Static Pressure" reach different creators.
    ''' </summary>
    Private Sub SetTablesMenuFunctionsPointers()
        ' Each helper adds to the same list. Their order does not change lookups, because
        ' SortedList keeps keys ordered by its comparer. A key repeated in two helpers would throw
        ' from the later Add and abort the constructor.
        AddControlMenuTableCreators()
        AddDeviceMenuTableCreators()
        AddManagementMenuTableCreators()
        AddScaleMenuTableCreators()
        AddHistoryMenuTableCreators()
        AddTestMenuTableCreators()
        AddServiceMenuTableCreators()
        AddInstallMenuTableCreators()
        AddHotKeysMenuTableCreators()
        AddSetPointMenuTableCreators()
    End Sub
    ''' <summary>
    ''' Control menu keys. Two of these screen names recur elsewhere with different creators:
    ''' "Static Pressure" under TEST, and "StaticPressure" without spaces under SET POINT.
    ''' </summary>
    Private Sub AddControlMenuTableCreators()
        ' The menu part of each key is upper case to match the upper-cased menu name built in
        ' CreateTable. The part after "->" is compared exactly as written.
        m_objTablesMenusFunctions.Add("[CONTROL]->Temperature Curve", AddressOf CreateTemperatureCurve)
        m_objTablesMenusFunctions.Add("[CONTROL]->Humidity Treatment", AddressOf CreateHumidityTreatment)
        ' The slash is part of the key text, so the screen name must be passed as "Min/Max Level",
        ' slash included.
        m_objTablesMenusFunctions.Add("[CONTROL]->Min/Max Level", AddressOf CreateMinMaxLevel)
        m_objTablesMenusFunctions.Add("[CONTROL]->Minimum Vent Timer", AddressOf CreateMinimumVentTimer)
        m_objTablesMenusFunctions.Add("[CONTROL]->Static Pressure", AddressOf CreateStaticPressure)
        m_objTablesMenusFunctions.Add("[CONTROL]->Timer Settings", AddressOf CreateTimerSettings)
        m_objTablesMenusFunctions.Add("[CONTROL]->Control Mode", AddressOf CreateControlMode)
        m_objTablesMenusFunctions.Add("[CONTROL]->System Parameters", AddressOf CreateSystemParameters)
        m_objTablesMenusFunctions.Add("[CONTROL]->CO2 Treatment", AddressOf CreateCO2Treatment)
    End Sub
    ''' <summary>
    ''' Device menu keys. Several of the creators they reach choose a class by memory version
    ''' instead of always building the same one.
    ''' </summary>
    Private Sub AddDeviceMenuTableCreators()
        m_objTablesMenusFunctions.Add("[DEVICE]->Temp And Timer Settings", AddressOf TempAndTimerSettings)
        m_objTablesMenusFunctions.Add("[DEVICE]->Levels Of Ventilation", AddressOf LevelsOfVentilation)
        m_objTablesMenusFunctions.Add("[DEVICE]->Variable Speed Fan Levels", AddressOf VariableSpeedFanLevels)
        m_objTablesMenusFunctions.Add("[DEVICE]->Cool Pad", AddressOf CoolPad)
        m_objTablesMenusFunctions.Add("[DEVICE]->Vent And Curtain Levels", AddressOf VentAndCurtainLevels)
        m_objTablesMenusFunctions.Add("[DEVICE]->Water And Feed", AddressOf WaterAndFeed)
        ' Registered as a separate key from "Water And Feed". Lookup compares whole strings rather
        ' than prefixes, so each key reaches its own creator.
        m_objTablesMenusFunctions.Add("[DEVICE]->Water And Feed Quantity", AddressOf WaterAndFeedQuantity)
        m_objTablesMenusFunctions.Add("[DEVICE]->Stir Fan Levels", AddressOf StirFanLevels)
        ' Unlike the other device keys, this screen name has no spaces and must be passed as
        ' written. This key and "Light" below both reach version-dependent creators.
        m_objTablesMenusFunctions.Add("[DEVICE]->LightForNoFeedDays", AddressOf LightForNoFeedDays)
        m_objTablesMenusFunctions.Add("[DEVICE]->Light", AddressOf Light)
        m_objTablesMenusFunctions.Add("[DEVICE]->Stir Fan Program", AddressOf StirFanProgram)
        m_objTablesMenusFunctions.Add("[DEVICE]->Emergency Setting", AddressOf EmergencySetting)
        m_objTablesMenusFunctions.Add("[DEVICE]->Foggers", AddressOf Foggers)
        m_objTablesMenusFunctions.Add("[DEVICE]->Extra Systems", AddressOf ExtraSystems)
        m_objTablesMenusFunctions.Add("[DEVICE]->Water On Demand", AddressOf WaterOnDemand)
        m_objTablesMenusFunctions.Add("[DEVICE]->Natural Program", AddressOf NaturalProgram)
    End Sub
    ''' <summary>
    ''' Management menu keys. The bracketed menu text is the full word "MANAGEMENT", so any shorter
    ''' menu name finds nothing and CreateTable returns Nothing.
    ''' </summary>
    Private Sub AddManagementMenuTableCreators()
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Bird Inventory", AddressOf BirdInventory)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Feed Inventory", AddressOf FeedInventory)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Time And Date", AddressOf TimeAndDate)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Growth Day And Flock", AddressOf GrowthDayAndFlock)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Alarm Setting", AddressOf AlarmSetting)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Alarm Reset", AddressOf AlarmReset)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Fail Safe Setting", AddressOf FailSafeSetting)
        ' The key text "Relay Current Setting" and the creator name RelayCurrent differ. Callers
        ' pass the key text, so renaming the creator does not affect them.
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Relay Current Setting", AddressOf RelayCurrent)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Password", AddressOf Password)
        ' The creator for this key sits among the service creators, but this management key is the
        ' only one that reaches it.
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Feed Line Calibration", AddressOf FeedLineCalibration)

    End Sub
    ''' <summary>
    ''' Scale menu keys. "Feed Conversion" here and under HISTORY reach the same creator.
    ''' </summary>
    Private Sub AddScaleMenuTableCreators()
        m_objTablesMenusFunctions.Add("[SCALE]->Scale Layout", AddressOf ScaleLayout)
        m_objTablesMenusFunctions.Add("[SCALE]->General Settings", AddressOf GeneralSettings)
        m_objTablesMenusFunctions.Add("[SCALE]->Bird Scale Setting", AddressOf BirdScaleSetting)
        m_objTablesMenusFunctions.Add("[SCALE]->Silo Setting", AddressOf SiloSetting)
        m_objTablesMenusFunctions.Add("[SCALE]->Bird Curve", AddressOf BirdCurve)
        m_objTablesMenusFunctions.Add("[SCALE]->Feed Conversion", AddressOf FeedConversion)
        m_objTablesMenusFunctions.Add("[SCALE]->Scale Test", AddressOf ScaleTest)
        m_objTablesMenusFunctions.Add("[SCALE]->Scale Calibration", AddressOf ScaleCalibration)
        m_objTablesMenusFunctions.Add("[SCALE]->Last 100 Weights", AddressOf Last100Weights)
        ' The key contains a slash, "Silo/Auger Layout", and it is the only key that reaches
        ' AugerLayout.
        m_objTablesMenusFunctions.Add("[SCALE]->Silo/Auger Layout", AddressOf AugerLayout)
    End Sub
    ''' <summary>
    ''' History menu keys. Most of them reach creators that build a History-prefixed class, but
    ''' "Feed Conversion" reaches the creator that the scale menu also uses.
    ''' </summary>
    Private Sub AddHistoryMenuTableCreators()
        m_objTablesMenusFunctions.Add("[HISTORY]->Temperature", AddressOf Temperature)
        m_objTablesMenusFunctions.Add("[HISTORY]->Humidity", AddressOf Humidity)
        m_objTablesMenusFunctions.Add("[HISTORY]->CO2", AddressOf CO2)
        m_objTablesMenusFunctions.Add("[HISTORY]->Ammonia", AddressOf Ammonia)
        m_objTablesMenusFunctions.Add("[HISTORY]->Water", AddressOf Water)
        m_objTablesMenusFunctions.Add("[HISTORY]->Feed", AddressOf Feed)
        ' Same creator as "[SCALE]->Feed Conversion", so both keys yield the same table class.
        m_objTablesMenusFunctions.Add("[HISTORY]->Feed Conversion", AddressOf FeedConversion)
        m_objTablesMenusFunctions.Add("[HISTORY]->Mortality", AddressOf Mortality)
        m_objTablesMenusFunctions.Add("[HISTORY]->Heaters", AddressOf Heaters)
        m_objTablesMenusFunctions.Add("[HISTORY]->Radiant Heaters", AddressOf RadiantHeaters)
        m_objTablesMenusFunctions.Add("[HISTORY]->Alarms", AddressOf Alarms)
        m_objTablesMenusFunctions.Add("[HISTORY]->Table Of Events", AddressOf TableOfEvents)
        m_objTablesMenusFunctions.Add("[HISTORY]->History View", AddressOf HistoryView)

        m_objTablesMenusFunctions.Add("[HISTORY]->Scale History", AddressOf ScaleHistory)
        m_objTablesMenusFunctions.Add("[HISTORY]->Power Consumption", AddressOf PowerConsumption)
    End Sub
    ''' <summary>
    ''' Test menu keys. "Analog Sensors", "Digital Sensors" and "Static Pressure" also exist under
    ''' INSTALLATION or CONTROL, but here they reach separate creators that build test classes.
    ''' </summary>
    Private Sub AddTestMenuTableCreators()
        m_objTablesMenusFunctions.Add("[TEST]->Analog Sensors", AddressOf AnalogSensorsForTestMenu)
        m_objTablesMenusFunctions.Add("[TEST]->Digital Sensors", AddressOf DigitalSensorsForTestMenu)
        m_objTablesMenusFunctions.Add("[TEST]->Static Pressure", AddressOf StaticPressure)
        m_objTablesMenusFunctions.Add("[TEST]->Hardware Checklist", AddressOf HardwareChecklist)
        m_objTablesMenusFunctions.Add("[TEST]->Emergency Status", AddressOf EmergencyStatus)
        m_objTablesMenusFunctions.Add("[TEST]->Version", AddressOf Version)

    End Sub
    ''' <summary>
    ''' Service menu keys. "Feed Calibration" here reaches FeedCalibration, a different creator from
    ''' the one behind the management "Feed Line Calibration" key.
    ''' </summary>
    Private Sub AddServiceMenuTableCreators()
        m_objTablesMenusFunctions.Add("[SERVICE]->Temperature Calibration", AddressOf TemperatureCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Humidity Calibration", AddressOf HumidityCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Feed Calibration", AddressOf FeedCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Water Calibration", AddressOf WaterCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Set Plug Interface", AddressOf SetPlugInterface)
        m_objTablesMenusFunctions.Add("[SERVICE]->Nipple Flushing", AddressOf NippleFlushing)
        m_objTablesMenusFunctions.Add("[SERVICE]->Feeders And Drinkers", AddressOf FeedersAndDrinkers)
        m_objTablesMenusFunctions.Add("[SERVICE]->Wind Direction Calibration", AddressOf WindDirectionCalibration)

    End Sub
    ''' <summary>
    ''' Installation menu keys. The bracketed text is "INSTALLATION", not the shorter word in this
    ''' method's name, and the caller must pass the full word.
    ''' </summary>
    Private Sub AddInstallMenuTableCreators()
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Setup", AddressOf Setup)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Relay Layout", AddressOf RelayLayout)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Analog Sensors", AddressOf AnalogSensorsForInstallMenu)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Digital Sensors", AddressOf DigitalSensorsForInstallMenu)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Analog Output", AddressOf AnalogOutput)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Curtain Setup", AddressOf CurtainSetup)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Temp Definition", AddressOf TempDefinition)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Fans Air Capacity", AddressOf FansAirCapacity)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->House Dimensions", AddressOf HouseDimensions)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Communication", AddressOf Communication)
    End Sub
    Private Sub AddHotKeysMenuTableCreators()
        ' Hot key and set point screen names are registered without spaces, unlike the other
        ' menus. Callers must pass them exactly as written here, e.g. "TemperatrueAndHumidity".
        m_objTablesMenusFunctions.Add("[HOT KEY]->TemperatrueAndHumidity", AddressOf CreateHKTemperatrueAndHumidity)
        m_objTablesMenusFunctions.Add("[HOT KEY]->StirFan", AddressOf CreateHKStirFan)
        ' The key "AnalogOutputStatus" reaches CreateHKAnalogOut, so key text and creator names do
        ' not line up word for word. Match on the key when adding callers.
        m_objTablesMenusFunctions.Add("[HOT KEY]->AnalogOutputStatus", AddressOf CreateHKAnalogOut)
        m_objTablesMenusFunctions.Add("[HOT KEY]->ZoneInlet", AddressOf CreateHKZoneInlet)
        m_objTablesMenusFunctions.Add("[HOT KEY]->WaterAndFeedStatus", AddressOf CreateHKWaterAndFeed)
        m_objTablesMenusFunctions.Add("[HOT KEY]->LightStatus", AddressOf CreateHKLight)
        m_objTablesMenusFunctions.Add("[HOT KEY]->CurtainsPosition", AddressOf CreateHKCurtains)
        m_objTablesMenusFunctions.Add("[HOT KEY]->CurveStatus", AddressOf CreateHKCurveStatus)
        m_objTablesMenusFunctions.Add("[HOT KEY]->FeedBin", AddressOf CreateHKFeedBin)
        m_objTablesMenusFunctions.Add("[HOT KEY]->BirdScale", AddressOf CreateHKBirdScale)
        m_objTablesMenusFunctions.Add("[HOT KEY]->AirStatus", AddressOf CreateHKAirStatus)
        m_objTablesMenusFunctions.Add("[HOT KEY]->Natural", AddressOf CreateHKnatural)
    End Sub
    ''' <summary>
    ''' Set point keys, also written without spaces. Several repeat device, control or management
    ''' screen names, but they reach separate creators that build Sys_ classes.
    ''' </summary>
    Private Sub AddSetPointMenuTableCreators()
        m_objTablesMenusFunctions.Add("[SET POINT]->VentAndCurtainLevels", AddressOf CreateVentAndCurtainsLevelsSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->Light", AddressOf CreateLightSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->Fogger", AddressOf CreateFoggerSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->FeedInventory", AddressOf CreateFeedInventorySetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->HumidityTreatment", AddressOf CreateHumidityTreatmentSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->LevelsOfVentilation", AddressOf CreateLevelsOfVentilationSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->WaterAndFeed", AddressOf CreateWaterAndFeedSetPoint)
        ' The key "CoolPad" reaches CreateCoolingSetPoint, which builds Sys_CoolPad. The device
        ' key "Cool Pad", with a space, builds CoolPad instead.
        m_objTablesMenusFunctions.Add("[SET POINT]->CoolPad", AddressOf CreateCoolingSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->AlarmSetting", AddressOf CreateAlarmSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->NippleFlush", AddressOf CreateNippleFlushSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->SoftMin", AddressOf CreateSoftMinSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->ByWeight", AddressOf CreateByWeightSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->FeederAndDrinkers", AddressOf CreateFeederDrinkerSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->AnalogOutput", AddressOf CreateAnalogOutputSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->TemperatureCurve", AddressOf CreateTemperatureCurveSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->EmergencySetting", AddressOf CreateEmergencySettingSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->StaticPressure", AddressOf CreatePressureSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->CO2Treatment", AddressOf CreateCo2SetPoint)
        ' The key "GlobalSetting" reaches CreateGlobalSettingSetPoint, which builds Sys_BirdCurve.
        ' "[SCALE]->General Settings" builds GlobalSetting through a different creator.
        m_objTablesMenusFunctions.Add("[SET POINT]->GlobalSetting", AddressOf CreateGlobalSettingSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->NaturalProgram", AddressOf CreateNaturalProgramSetPoint)

    End Sub
#Region "Table Creation Methods"
#Region "Control Menu Tables Creators"
    Private Sub CreateTemperatureCurve()
        m_objTable = New TemperatureCurve()
    End Sub
    Private Sub CreateStaticPressure()
        ' Reached by "[CONTROL]->Static Pressure". The Sub named StaticPressure in the test region
        ' is the creator for the TEST key and builds PressureTest, so renaming either one must
        ' keep the two apart.
        m_objTable = New StaticPressure_Precision
    End Sub

    Private Sub CreateHumidityTreatment()
        m_objTable = New HumidityTreatment
    End Sub

    Private Sub CreateMinMaxLevel()
        m_objTable = New MinMaxLevel
    End Sub

    Private Sub CreateMinimumVentTimer()
        Select Case m_enumPaltinumType
            Case ControllerType.cBroiler2006

            Case ControllerType.cBroiler2010

            Case ControllerType.cBroiler207

            Case ControllerType.cBroiler208

            Case ControllerType.cBroiler209

            Case ControllerType.cPigHog

            Case ControllerType.cLayer202V2

            Case ControllerType.cLayer203

            Case ControllerType.cLayer204

            Case ControllerType.cLayer208

        End Select
    End Sub

    Private Sub CreateTimerSettings()
        Select Case m_enumPaltinumType
            Case ControllerType.cBroiler2006

            Case ControllerType.cBroiler2010

            Case ControllerType.cBroiler207

            Case ControllerType.cBroiler208

            Case ControllerType.cBroiler209

            Case ControllerType.cPigHog

            Case ControllerType.cLayer202V2

            Case ControllerType.cLayer203

            Case ControllerType.cLayer204

            Case ControllerType.cLayer208

        End Select
    End Sub

    Private Sub CreateControlMode()
        ' Only cPigHog gets the pig variant. Every other controller type, including any value not
        ' in the enum, gets ControlMode.
        If (m_enumPaltinumType = ControllerType.cPigHog) Then
            m_objTable = New ControlModePigs
        Else
            m_objTable = New ControlMode
        End If
    End Sub

    Private Sub CreateSystemParameters()
        m_objTable = New SystemParameters
    End Sub

    Private Sub CreateCO2Treatment()
        m_objTable = New CO2Treatment
    End Sub
#End Region
#Region "Device Menu Tables Creators"
    Private Sub TempAndTimerSettings()
        Select Case m_enumPaltinumType
            Case ControllerType.cBroiler2006

            Case ControllerType.cBroiler2010

            Case ControllerType.cBroiler207

            Case ControllerType.cBroiler208

            Case ControllerType.cBroiler209

            Case ControllerType.cPigHog

            Case ControllerType.cLayer202V2

            Case ControllerType.cLayer203

            Case ControllerType.cLayer204

            Case ControllerType.cLayer208

        End Select
    End Sub
    Private Sub LevelsOfVentilation()
        ' New expects a type here, so this builds the LevelsOfVentilation class, not the enclosing
        ' Sub of the same name. The same holds for the other creators that share a name with their
        ' class.
        m_objTable = New LevelsOfVentilation
    End Sub
    Private Sub VariableSpeedFanLevels()
        m_objTable = New SpeedFanLevels
    End Sub
    Private Sub CoolPad()
        m_objTable = New CoolPad
    End Sub
    Private Sub VentAndCurtainLevels()
        ' Only cLayer202V2 gets the layers table. cBroiler2006 and every other type share the
        ' broiler table, so cLayer203, cLayer204 and cLayer208 also get VentAndCurtainLevelsBro.
        Select Case m_enumPaltinumType
            Case ControllerType.cBroiler2006
                ' This case and Case Else build the same class, so cLayer202V2 is the only case
                ' that changes the result.
                m_objTable = New VentAndCurtainLevelsBro
            Case ControllerType.cLayer202V2
                m_objTable = New VentAndCurtainLevelsLayers
            Case Else
                m_objTable = New VentAndCurtainLevelsBro
        End Select
    End Sub
    Private Sub WaterAndFeed()
        ' Memory versions 0 through 3 use the older class. Any other value selects the new class,
        ' including 4 and up and any negative value. Example: version 3 gives
        ' WaterAndFeedBaseClass and version 4 gives WaterAndFeedNew.
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New WaterAndFeedBaseClass
            Case Else
                m_objTable = New WaterAndFeedNew
        End Select
    End Sub
    Private Sub WaterAndFeedQuantity()
        ' Same version split as WaterAndFeed: 0 to 3 give WaterAndFeedQuantity, anything else
        ' gives WaterAndFeedQuantityNew.
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New WaterAndFeedQuantity
            Case Else
                m_objTable = New WaterAndFeedQuantityNew
        End Select

    End Sub
    Private Sub Light()
        ' Same version split: 0 to 3 give LightForFeedDays, anything else, negatives included,
        ' gives LightForFeedDaysNew.
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New LightForFeedDays

            Case Else
                m_objTable = New LightForFeedDaysNew
        End Select
    End Sub

    Private Sub LightForNoFeedDays()
        ' Same version split: 0 to 3 give LightForNoFeedDays, anything else gives
        ' LightForNoFeedDaysNew.
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New LightForNoFeedDays

            Case Else
                m_objTable = New LightForNoFeedDaysNew
        End Select
    End Sub
    Private Sub StirFanLevels()
        m_objTable = New StirFanLevels
    End Sub
    Private Sub StirFanProgram()
        m_objTable = New StirFanProgram
    End Sub
    Private Sub EmergencySetting()
        m_objTable = New EmergencySetting
    End Sub
    Private Sub Foggers()
        m_objTable = New Foggers
    End Sub
    Private Sub ExtraSystems()
        m_objTable = New ExtraSystems
    End Sub
    Private Sub WaterOnDemand()
        m_objTable = New WaterOnDemand
    End Sub
    Private Sub NaturalProgram()
        m_objTable = New NaturalProgram
    End Sub
#End Region
#Region "Management Menu Table Creators"
    Private Sub BirdInventory()
        m_objTable = New BirdInventory
    End Sub
    Private Sub FeedInventory()
        m_objTable = New FeedInventoryNew
    End Sub
    Private Sub TimeAndDate()
        ' The "Time And Date" management key builds the class named Time.
        m_objTable = New Time
    End Sub
    Private Sub GrowthDayAndFlock()
        m_objTable = New GrowthDay
    End Sub
    Private Sub AlarmSetting()
        m_objTable = New AlarmSettingNew
    End Sub
    Private Sub AlarmReset()
        m_objTable = New AlarmReset
    End Sub
    Private Sub FailSafeSetting()
        ' The "Fail Safe Setting" key builds the class FailSave, under the name as it stands.
        m_objTable = New FailSave
    End Sub
    Private Sub RelayCurrent()
        m_objTable = New RelayCurrentBase
    End Sub
    Private Sub Password()
        m_objTable = New Password
    End Sub

#End Region
#Region "Scale Tables Creators"
    Private Sub ScaleLayout()
        m_objTable = New ScaleLayout
    End Sub
    Private Sub GeneralSettings()
        ' The "General Settings" scale key builds GlobalSetting. The set point key "GlobalSetting"
        ' goes to another creator and builds Sys_BirdCurve.
        m_objTable = New GlobalSetting
    End Sub
    Private Sub BirdScaleSetting()
        m_objTable = New BirdScaleSetting
    End Sub
    Private Sub SiloSetting()
        m_objTable = New SiloSetting
    End Sub
    Private Sub BirdCurve()
        m_objTable = New BirdCurve
    End Sub
    Private Sub ScaleTest()
        m_objTable = New ScaleTest
    End Sub
    Private Sub ScaleCalibration()
        m_objTable = New ScaleCalibration
    End Sub
    Private Sub Last100Weights()
        Select Case m_enumPaltinumType
            Case ControllerType.cBroiler2006

            Case ControllerType.cBroiler2010

            Case ControllerType.cBroiler207

            Case ControllerType.cBroiler208

            Case ControllerType.cBroiler209

            Case ControllerType.cPigHog

            Case ControllerType.cLayer202V2

            Case ControllerType.cLayer203

            Case ControllerType.cLayer204

            Case ControllerType.cLayer208

        End Select
    End Sub
    Private Sub AugerLayout()
        m_objTable = New AugerLayout
    End Sub
#End Region
#Region "History Tables Creators"
    Private Sub Temperature()
        m_objTable = New HistoryTemperature()
    End Sub

    Private Sub Humidity()
        m_objTable = New HistoryHumidity
    End Sub
    Private Sub Ammonia()
        m_objTable = New HistoryAmmonia
    End Sub
    Private Sub CO2()
        m_objTable = New HistoryCO2
    End Sub
    Private Sub Water()
        m_objTable = New HistoryWater
    End Sub
    Private Sub Feed()
        Select Case m_enumPaltinumType

        End Select
    End Sub
    Private Sub FeedConversion()
        ' Reached from both the SCALE and HISTORY "Feed Conversion" keys. Each call makes a new
        ' FeedConversion, so the tables returned for the two keys are separate objects.
        m_objTable = New FeedConversion
    End Sub
    Private Sub Mortality()
        m_objTable = New HistoryMortality
    End Sub
    Private Sub Heaters()
        m_objTable = New HistoryHeaters
    End Sub
    Private Sub RadiantHeaters()
        m_objTable = New HistoryRadiantHeaters
    End Sub
    Private Sub Alarms()
        m_objTable = New HistoryAlarms
    End Sub
    Private Sub EggRoom()
        m_objTable = New HistoryEggRoom
    End Sub
    Private Sub TableOfEvents()
        ' The "Table Of Events" key builds HistoryEvents.
        m_objTable = New HistoryEvents
    End Sub
    Private Sub HistoryView()
        Select Case m_enumPaltinumType

        End Select

    End Sub
    Private Sub PowerConsumption()
        m_objTable = New HistoryPowerConsumption
    End Sub
    Private Sub ScaleHistory()
        Select Case m_intMemoryVersion

        End Select
        ' This assignment comes after the Select Case and depends on nothing else, so every memory
        ' version gets HistoryScales.
        m_objTable = New HistoryScales
    End Sub
#End Region
#Region "Test Menu Tables Creators"
    Private Sub AnalogSensorsForTestMenu()
        ' The test menu's analog sensors screen builds AnalogSensorsTest, while
        ' "[INSTALLATION]->Analog Sensors" builds AnalogSensors through
        ' AnalogSensorsForInstallMenu.
        m_objTable = New AnalogSensorsTest
    End Sub
    Private Sub DigitalSensorsForTestMenu()
        m_objTable = New DigitalSensorsTest
    End Sub
    Private Sub StaticPressure()
        ' Creator for "[TEST]->Static Pressure". It is not the one behind the CONTROL key of the
        ' same screen name.
        m_objTable = New PressureTest
    End Sub
    Private Sub HardwareChecklist()
        m_objTable = New HardwareChecklist
    End Sub
    Private Sub EmergencyStatus()
        m_objTable = New EmergencyStatus
    End Sub
    Private Sub Version()
        Select Case m_enumPaltinumType
            Case ControllerType.cBroiler2006

            Case ControllerType.cBroiler2010

            Case ControllerType.cBroiler207

            Case ControllerType.cBroiler208

            Case ControllerType.cBroiler209

            Case ControllerType.cPigHog

            Case ControllerType.cLayer202V2

            Case ControllerType.cLayer203

            Case ControllerType.cLayer204

            Case ControllerType.cLayer208

        End Select
        ' Runs after the Select Case, so every controller type, listed in it or not, gets
        ' VersionInfo.
        m_objTable = New VersionInfo
    End Sub

#End Region
#Region "Service Menu Tables Creators"
    Private Sub TemperatureCalibration()
        m_objTable = New TempFactor
    End Sub
    Private Sub HumidityCalibration()
        ' The boundary is inclusive. Version 15 and anything lower, negatives included, use
        ' HumidityFactor. Versions 16 and up use HumidityFactorComm.
        If (m_intMemoryVersion <= 15) Then
            m_objTable = New HumidityFactor
        Else
            m_objTable = New HumidityFactorComm
        End If

    End Sub
    Private Sub FeedCalibration()
        m_objTable = New FeedCalibration
    End Sub
    Private Sub FeedLineCalibration()
        ' Builds FeedLineCalibration. This is separate from the service "Feed Calibration" screen,
        ' whose creator builds FeedCalibration.
        m_objTable = New FeedLineCalibration
    End Sub
    Private Sub WaterCalibration()
        m_objTable = New WaterCalibration
    End Sub
    Private Sub SetPlugInterface()
        ' The "Set Plug Interface" service key builds GoldPlug.
        m_objTable = New GoldPlug
    End Sub
    Private Sub NippleFlushing()
        ' Builds NippleFlush. The set point key "NippleFlush" builds Sys_NippleFlushing through
        ' CreateNippleFlushSetPoint instead.
        m_objTable = New NippleFlush
    End Sub
    Private Sub FeedersAndDrinkers()
        m_objTable = New FeederAndDrinkers
    End Sub
    Private Sub WindDirectionCalibration()
        m_objTable = New WindCalibration
    End Sub
#End Region
#Region "Install Menu Table Creators"
    Private Sub Setup()
        ' As in VentAndCurtainLevels, only cLayer202V2 gets SetupLayers. All other types,
        ' including the other layer types, get SetupBroiler.
        Select Case m_enumPaltinumType
            Case ControllerType.cBroiler2006
                m_objTable = New SetupBroiler
            Case ControllerType.cLayer202V2
                m_objTable = New SetupLayers
            Case Else
                m_objTable = New SetupBroiler


        End Select
    End Sub
    Private Sub RelayLayout()
        m_objTable = New RelayLayout
    End Sub

    Private Sub AnalogSensorsForInstallMenu()
        m_objTable = New AnalogSensors
    End Sub

    Private Sub DigitalSensorsForInstallMenu()
        ' There is no controller type check here, unlike Setup. Every type gets
        ' DigitalSensorsBroiler for the installation digital sensors screen.
        m_objTable = New DigitalSensorsBroiler
    End Sub
    Private Sub AnalogOutput()
        m_objTable = New AnalogOutput
    End Sub

    Private Sub CurtainSetup()
        m_objTable = New CurtainSetup
    End Sub
    Private Sub TempDefinition()
        m_objTable = New TempDefinition
    End Sub
    Private Sub FansAirCapacity()
        m_objTable = New FanAirCapacity
    End Sub
    Private Sub HouseDimensions()
        m_objTable = New HouseDimensions
    End Sub
    Private Sub Communication()
        ' The "Communication" installation key builds the class Serial.
        m_objTable = New Serial
    End Sub

#End Region
#Region "Hot Keys table Creators"
    Private Sub CreateHKTemperatrueAndHumidity()
        ' Version 22 is the first to get the new table. Example: 21 gives HK_TempAndHumidity and
        ' 22 gives HK_TempAndHumidityNew.
        If m_intMemoryVersion >= 22 Then
            m_objTable = New HK_TempAndHumidityNew
        Else
            m_objTable = New HK_TempAndHumidity
        End If

    End Sub
    Private Sub CreateHKStirFan()
    End Sub
    Private Sub CreateHKCurveStatus()
        ' Same boundary as the temperature hot key: 22 and up give HK_CurveNew, 21 and below give
        ' HK_Curve.
        If m_intMemoryVersion >= 22 Then
            m_objTable = New HK_CurveNew
        Else
            m_objTable = New HK_Curve
        End If

    End Sub
    Private Sub CreateHKAnalogOut()
        ' There is no version or type check here: every call builds HK_AnalogOutoputBroiler. The
        ' set point analog output screen, by contrast, splits at version 22.
        m_objTable = New HK_AnalogOutoputBroiler
    End Sub
    Private Sub CreateHKZoneInlet()
        m_objTable = New HK_ZoneInletPosition
    End Sub
    Private Sub CreateHKWaterAndFeed()
    End Sub
    Private Sub CreateHKLight()
        m_objTable = New HK_LightBase
    End Sub
    Private Sub CreateHKCurtains()
        m_objTable = New HK_Curtains
    End Sub
    Private Sub CreateHKFeedBin()
        m_objTable = New HK_Silo
    End Sub
    Private Sub CreateHKBirdScale()
    End Sub
    Private Sub CreateHKAirStatus()
        m_objTable = New HK_AirStatus
    End Sub
    Private Sub CreateHKnatural()
        m_objTable = New HK_Natural
    End Sub

#End Region
#Region "Set Point Table Creators"
    Private Sub CreateEmergencySettingSetPoint()
        m_objTable = New Sys_EmergencySet
    End Sub
    ''' <summary>
    ''' Public, unlike the creators around it, so outside code can call it directly. The table it
    ''' stores is reachable only through m_objTable, which the next CreateTable clears before its
    ''' lookup.
    ''' </summary>
    Public Sub CreatePressureSetPoint()
        m_objTable = New Sys_StaticPressure
    End Sub
    Public Sub CreateCo2SetPoint()
        m_objTable = New Sys_CO2
    End Sub
    Public Sub CreateGlobalSettingSetPoint()
        m_objTable = New Sys_BirdCurve
    End Sub
    Private Sub CreateTemperatureCurveSetPoint()
        m_objTable = New Sys_TemperatureCurve
    End Sub
    Private Sub CreateAnalogOutputSetPoint()
        ' Same boundary of 22: 22 and up give Sys_AnalogOutputNew, lower versions give
        ' Sys_AnalogOutput.
        If m_intMemoryVersion >= 22 Then
            m_objTable = New Sys_AnalogOutputNew
        Else
            m_objTable = New Sys_AnalogOutput
        End If

    End Sub
    Private Sub CreateSoftMinSetPoint()
        m_objTable = New Sys_SoftMinMaxLevel
    End Sub
    Private Sub CreateByWeightSetPoint()
        m_objTable = New Sys_ByWeightMinMaxLevel
    End Sub
    Private Sub CreateNippleFlushSetPoint()
        m_objTable = New Sys_NippleFlushing
    End Sub
    Private Sub CreateLevelsOfVentilationSetPoint()
        m_objTable = New Sys_VentilationLevels
    End Sub
    Private Sub CreateCoolingSetPoint()
        m_objTable = New Sys_CoolPad
    End Sub
    Private Sub CreateWaterAndFeedSetPoint()
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New Sys_WaterAndFeed
            Case Else
                m_objTable = New Sys_WaterAndFeed

        End Select
    End Sub
    Private Sub CreateAlarmSetPoint()
        ' The "AlarmSetting" set point builds Sys_Alarm_Setting, while the management "Alarm
        ' Setting" key builds AlarmSettingNew.
        m_objTable = New Sys_Alarm_Setting

    End Sub
    Private Sub CreateFeederDrinkerSetPoint()
        m_objTable = New Sys_FeedersAndDrinkers
    End Sub
    Private Sub CreateVentAndCurtainsLevelsSetPoint()
        ' Mirrors VentAndCurtainLevels. Only cLayer202V2 gets the layer set point table, and every
        ' other type gets Sys_VentAndCurtainLevels.
        Select Case m_enumPaltinumType
            Case ControllerType.cBroiler2006
                m_objTable = New Sys_VentAndCurtainLevels
            Case ControllerType.cLayer202V2
                m_objTable = New Sys_VentAndCurtainLevelsLayer
            Case Else
                m_objTable = New Sys_VentAndCurtainLevels
        End Select
    End Sub
    Private Sub CreateFoggerSetPoint()
        m_objTable = New Sys_Foggers
    End Sub
    Private Sub CreateLightSetPoint()
        ' The set point Light screen has no version check, unlike the device "Light" creator,
        ' which splits between versions 3 and 4.
        m_objTable = New Sys_Light
    End Sub

    Private Sub CreateRelaysSetPoint()
        Select Case m_enumPaltinumType
            Case ControllerType.cBroiler2006

            Case ControllerType.cBroiler2010

            Case ControllerType.cBroiler207

            Case ControllerType.cBroiler208

            Case ControllerType.cBroiler209

            Case ControllerType.cPigHog

            Case ControllerType.cLayer202V2

            Case ControllerType.cLayer203

            Case ControllerType.cLayer204

            Case ControllerType.cLayer208

        End Select
    End Sub
    Private Sub CreateFeedInventorySetPoint()
        ' Same version split as the device tables: 0 to 3 give Sys_FeedInventory, anything else
        ' gives Sys_NewFeedInventory. The management menu's FeedInventory creator has no version
        ' check and always builds FeedInventoryNew.
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New Sys_FeedInventory
            Case Else
                m_objTable = New Sys_NewFeedInventory
        End Select
    End Sub
    Private Sub CreateHumidityTreatmentSetPoint()
        ' The HumidityTreatment set point builds Sys_Humidity for every controller type and memory
        ' version.
        m_objTable = New Sys_Humidity
    End Sub
    Private Sub CreateNaturalProgramSetPoint()
        ' The "NaturalProgram" set point builds Sys_NaturalProgram. The device "Natural Program"
        ' key builds NaturalProgram through its own creator.
        m_objTable = New Sys_NaturalProgram
    End Sub
#End Region

#End Region
End Class
