''' <summary>
''' Lists the functions a relay output can take, stored as a Byte. The first block numbers itself
''' from NONE 0 to VAR_SPEED_FAN 24. Each later member either takes an explicit number from 25 to
''' 128 or copies another member's value, so several names can share one number. Code that compares
''' by value cannot tell such names apart.
''' </summary>
Public Enum SmartExtendedRelay As Byte 'for Production
    NONE
    HEAT2
    HEAT3
    MV_FAN1
    MV_FAN2
    FAN1
    FAN2
    FAN3
    FAN4
    FAN5
    FAN6
    FAN7
    FAN8
    FAN9
    CURT1OPEN
    CURT1CLOSE
    CURT2OPEN
    CURT2CLOSE
    LIGHT
    ALARM
    COOL
    TIMER1
    TIMER2
    TIMER3
    VAR_SPEED_FAN
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    ' The settings grid writer and reader test one relay under different names; those names are set equal.
    ' The one-time read's fan relays 1 to 7 (RELAY_FAN_n) are the same seven on/off fans (RELAY_FANn).
    Air_Conditioning = 25
    Alarm_Low = 26
    Alarm_Low_AL1 = 27
    ANALOG_IN = 28
    ANALOGInRelay = 29
    AUX1 = 30
    AUX2 = 31
    ''' <summary>
    ''' Cooling equals Air_Conditioning, 25, so a test for either name also matches the other.
    ''' </summary>
    Cooling = Air_Conditioning
    Cooling_1 = 33
    Cooling_2 = 34
    COOLRelay = 35
    ''' <summary>
    ''' Takes its value from CurtainControl_No1, declared below, so it is 38; CURTAIN2_FULL and
    ''' e404_Curtain both become 39.
    ''' </summary>
    CURTAIN1_FULL = CurtainControl_No1
    CURTAIN2_FULL = CurtainControl_No2
    CurtainControl_No1 = 38
    CurtainControl_No2 = 39
    DeadBand = 40
    DeadBandRelay = 41
    Doors = 42
    Doors_Ventilation = 43
    e1_CO2_unit = 44
    e2_CO2_unit = 45
    e3_CO2_unit = 46
    e403_Fan = 47
    e404_Curtain = CurtainControl_No2
    e404_Light = 49
    ''' <summary>
    ''' Bound to LIGHT from the first block, 18, as Weekly_Light_Timer is too.
    ''' </summary>
    e405_lights = LIGHT
    e408_alarm = 51
    e4_CO2_unit = 52
    e5_Timer = Timer_7604
    e6_Timer = Timer_7605
    e7_Timer = Timer_7606
    Fan = 56
    Fan_Exhaust = 57
    Fan_Input = 58
    Fan_Tunnel = 59
    FANRelay = 60
    FLOOR_HEAT = Floor_Heat_Sable
    Floor_Heat_Sable = 62
    FOGRelay = 63
    FOR2RELAY = 64
    HEAT_1 = 65
    HEAT_2 = 66
    Heater = 67
    Heater_1 = 68
    Heater_2 = 69
    HEATRelay = 70
    HI_1 = 71
    HI_2 = 72
    HIRelay = 73
    Mech_Vent_1_in_more_Fans = 74
    Mech_Vent_2_in_more_Fans = 75
    ONRelay = 76
    OPRelay = 77
    Pad = 78
    PADRelay = 79
    ''' <summary>
    ''' PULSE_RELAY1 to 3 and e5_Timer to e7_Timer resolve pairwise to 124, 125 and 126.
    ''' </summary>
    PULSE_RELAY1 = Timer_7604
    PULSE_RELAY2 = Timer_7605
    PULSE_RELAY3 = Timer_7606
    Regular_Fan_3 = 83
    Regular_Fan_4 = 84
    Regular_Fan_5 = 85
    Regular_Fan_6 = 86
    Regular_Fan_7 = 87
    Regular_Fan_8 = 88
    Regular_Fan_9 = 89
    RELAY_FAN1 = Regular_Fan_3
    RELAY_FAN2 = Regular_Fan_4
    RELAY_FAN3 = Regular_Fan_5
    RELAY_FAN4 = Regular_Fan_6
    RELAY_FAN5 = Regular_Fan_7
    RELAY_FAN6 = Regular_Fan_8
    RELAY_FAN7 = Regular_Fan_9
    ''' <summary>
    ''' Resolves in two steps, RELAY_FAN_1 to RELAY_FAN1 to Regular_Fan_3, so all three equal 83;
    ''' RELAY_FAN_7 likewise ends at 89.
    ''' </summary>
    RELAY_FAN_1 = RELAY_FAN1
    RELAY_FAN_2 = RELAY_FAN2
    RELAY_FAN_3 = RELAY_FAN3
    RELAY_FAN_4 = RELAY_FAN4
    RELAY_FAN_5 = RELAY_FAN5
    RELAY_FAN_6 = RELAY_FAN6
    RELAY_FAN_7 = RELAY_FAN7
    RELAY_FOG_1 = 104
    RELAY_FOG_2 = 105
    RELAY_FOG_3 = 106
    Room_Heat = 107
    RP = 108
    Sensor = 109
    Sensor_Humidity = 110
    Sensor_Pressure = 111
    Sensor_Temp1 = 112
    Sensor_Temp2 = 113
    Sensor_Temp3 = 114
    Sensor_Temp4 = 115
    Sensor_Temp5 = 116
    Sensor_Temp6 = 117
    Sensor_Temp7 = 118
    Set_Point = 119
    Set_Point_Humidity = 120
    Set_Point_Temp = 121
    SYNC_FAN1 = Mech_Vent_1_in_more_Fans
    SYNC_FAN2 = Mech_Vent_2_in_more_Fans
    Timer_7604 = 124
    Timer_7605 = 125
    Timer_7606 = 126
    Valve = 127
    ''' <summary>
    ''' At 128 this is the largest value, inside the Byte range of 0 to 255.
    ''' </summary>
    Valve_Humidity = 128
    Weekly_Light_Timer = LIGHT
End Enum
