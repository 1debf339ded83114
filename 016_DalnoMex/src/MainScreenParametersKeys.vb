''' <summary>
''' Implicit Integer values from 0, in declaration order. The *_START members mark section
''' bounds and END_PARAMS closes the list. Adding or removing a key shifts every later value.
''' </summary>
Public Enum MainScreenParametersKeys As Integer

    STATUS_START


    Alarm
    Growth_Day
    ControllerDate
    Time
    Temperature_Curve
    House_Mode
    Siren
    IsFeeding
    IsController_Locked
    Vent_Mode ' 10
    Vent_Level
    Min_Vent_Level
    Max_Vent_Level
    Set_Temperature
    TemperatureOffset
    Heating_Temperatue
    Cooling_Temperatue
    Target_Humidity
    Target_Pressure
    Humidity_Treatment ' 20
    CO2_Treatment
    Cool_Pad_Flush
    Nipple_Flush
    Cycle
    Cycle_On_Time
    Cycle_Off_Time
    Mode
    Stage
    Feed_Supplied
    Target_Feed ' 30
    Feed_Weight
    Male_Feed_Supplied
    Male_Target_Feed
    Current_Level_CFM
    CFM_Percentage
    Current_Birds_Count_In_House
    Birds_Livability
    Feed_Consumption
    Feed_Consumption_Rate ' 39
    ''' <summary>
    ''' House_Connection_Status is 40, the last status key before SENSORS_START.
    ''' </summary>
    House_Connection_Status

    SENSORS_START ' 41
    ' Analog Sensors
    Tunnel_Temperature
    Average_Temperature
    Outside_Temperature
    Wind_Chill_Temperature
    Egg_Room_Temperature
    Work_Room_Temperature
    Feed_Area_Temperature
    Inside_Humidity
    Outside_Humidity
    Egg_Room_Humidity
    Static_Pressure
    WOD_Pressue
    Attic_Temperature
    Temperature_Sensor_1 ' 55
    Temperature_Sensor_2
    Temperature_Sensor_3
    Temperature_Sensor_4
    Temperature_Sensor_5
    Temperature_Sensor_6
    Temperature_Sensor_7
    Temperature_Sensor_8
    Temperature_Sensor_9
    Temperature_Sensor_10 '64
    Temperature_Sensor_11
    Temperature_Sensor_12
    Temperature_Sensor_13
    Temperature_Sensor_14
    Temperature_Sensor_15 '69
    Temperature_Sensor_16
    Temperature_Sensor_17
    Temperature_Sensor_18
    Temperature_Sensor_19
    Temperature_Sensor_20 '74
    Temperature_Sensor_21
    Temperature_Sensor_22
    Temperature_Sensor_23
    Temperature_Sensor_24
    Temperature_Sensor_25 '79
    Temperature_Sensor_26
    Temperature_Sensor_27
    Temperature_Sensor_28
    Temperature_Sensor_29
    Temperature_Sensor_30 '84
    Temperature_Sensor_31
    Temperature_Sensor_32
    Temperature_Sensor_33
    Temperature_Sensor_34
    Temperature_Sensor_35 '89
    Temperature_Sensor_36
    Ammonia
    HeatZonaA
    HeatZonaB
    HeatZonaC 'HeatZona94
    HeatZonaD
    HeatZonaE
    HeatZonaF
    Emergency_Temperature_1
    Emergency_Temperature_2
    'Players
    Daily_Water
    Daily_Feed
    Daily_Feed2
    Average_Weight
    Scale_1_Weight
    Scale_2_Weight
    Female_Weight
    Male_Weight
    Number_Of_Weights
    'Digital Sesnors
    Feed_Bin_1
    Feed_Bin_2
    Feed_Bin_3
    Feed_Bin_4
    Silo_1
    Silo_2
    Silo_3
    Silo_4
    Silo_5
    Silo_6
    Silo_7
    Silo_8
    Egg_Counter_1
    Egg_Counter_2
    Egg_Counter_3
    Egg_Counter_4
    Wind_Speed
    Wind_Direction
    Rain_Flow
    Rain
    CO2
    Hopper_Sensor
    Intermediate
    Circuit_Breaker_Temp
    Humidity_1
    Humidity_2
    ' Climate Control Relays
    RELAYS_START
    Heaters
    Heaters_High
    Radiant_Low
    Radiant_High
    Tunnel_Fans
    Exh_Fans
    Stir_Fans
    Cooling
    Cooling_Pad
    Foggers
    Attic1
    Air_Vent_1_Position
    Air_Vent_2_Position
    Tunnel_Curtain_1_Position
    Tunnel_Curtain_2_Position
    Tunnel_Curtain_3_Position
    Tunnel_Curtain_4_Position
    ''' <summary>
    ''' Curtain_1 to Curtain_12 take 153 to 164. ZoneInlet1 to ZoneInlet12 follow at 165 to 176.
    ''' </summary>
    Curtain_1_Position
    Curtain_2_Position
    Curtain_3_Position
    Curtain_4_Position
    Curtain_5_Position
    Curtain_6_Position
    Curtain_7_Position
    Curtain_8_Position
    Curtain_9_Position
    Curtain_10_Position
    Curtain_11_Position
    Curtain_12_Position
    ZoneInlet1
    ZoneInlet2
    ZoneInlet3
    ZoneInlet4
    ZoneInlet5
    ZoneInlet6
    ZoneInlet7
    ZoneInlet8
    ZoneInlet9
    ZoneInlet10
    ZoneInlet11
    ZoneInlet12
    ''' <summary>
    ''' Light (177) is a separate key from Light_1 to Light_10 (178 to 187). LightDimmer (188)
    ''' likewise comes before LightDimmer1 (189).
    ''' </summary>
    Light
    Light_1
    Light_2
    Light_3
    Light_4
    Light_5
    Light_6
    Light_7
    Light_8
    Light_9
    Light_10
    LightDimmer
    LightDimmer1
    LightDimmer2
    LightDimmer3
    LightDimmer4
    LightDimmer5
    LightDimmer6
    LightDimmer7
    LightDimmer8
    LightDimmer9
    LightDimmer10

    ''' <summary>
    ''' Water is 199, right after LightDimmer10 at 198.
    ''' </summary>
    Water
    Feeding
    Auger
    Auger2
    Extra_System
    Extra_System_1
    Extra_System_2
    Extra_System_3
    Extra_System_4
    Nest
    Nest_1
    Nest_2
    Nest_3
    Nest_4
    Water_Main
    Water_Bypass
    Water_Line
    Water_On_Demand
    S_Valve
    Feeder
    Variable_Heat
    Variable_Fan1
    Variable_Fan2
    Floor_Heater
    Room_Heater
    Minimum_Vent_Fan
    ON_OFF_Fan
    Inlet_Position
    Triac
    Curtain_Open
    Curtain_Close
    Timers
    Egg_Room_Heater
    Egg_Room_Fans
    Egg_Room_Cool
    Humidifier
    Male_Feeder
    CO2_Target
    ''' <summary>
    ''' WOD_Pressure is 237, a different key from the WOD_Pressue sensor at 53.
    ''' </summary>
    WOD_Pressure
    ' Statistic / History Data
    HISTORY_START
    Last24HourTemperature
    Last10DayAvgBirdWeight
    Rsw2Silo1
    Rsw2Silo2
    Rsw2DailyFeed1
    Rsw2DailyFeed2
    IsOnDailyFeed1
    IsOnDailyFeed2
    Rsw2Auger1
    Rsw2Auger2

    ''' <summary>
    ''' END_PARAMS is 249, one past Rsw2Auger2 at 248.
    ''' </summary>
    END_PARAMS
End Enum
