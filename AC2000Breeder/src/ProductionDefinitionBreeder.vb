' Declares small selector enumerations for the breeder screens and a Byte-backed set of relay
' function codes. The position of each member fixes its numeric value.
Imports AC2000_Broiler
Public Enum AnalogOutput
    None
    VariableFan
    Light
End Enum

Public Enum EggOrHatch
    Eggs
    Hatches
End Enum

Public Enum BirdSex
    Male
    Female
End Enum

''' <summary>
''' TOTAL is 0 and DAILY is 1, so reordering these members changes the values they stand for.
''' </summary>
Public Enum DailyOrTotal
    TOTAL
    DAILY
End Enum

''' <summary>
''' Implicit values count up from NONE = 0 to WATER_LINE10 = 84, so inserting or moving a member
''' shifts every code after it.
''' </summary>
Public Enum Relays As Byte
    NONE
    HEAT1
    HEAT2
    HEAT3
    HEAT4
    HEAT5
    HEAT6
    TUN_FAN1
    TUN_FAN2
    TUN_FAN3
    TUN_FAN4
    TUN_FAN5
    TUN_FAN6
    TUN_FAN7
    TUN_FAN8
    EXH_FAN1
    EXH_FAN2
    EXH_FAN3
    EXH_FAN4
    EXH_FAN5
    EXH_FAN6
    EXH_FAN7
    EXH_FAN8
    EXH_FAN9
    EXH_FAN10
    STIRFAN1
    STIRFAN2
    STIRFAN3
    STIRFAN4
    STIRFAN5
    STIRFAN6
    STIRFAN7
    STIRFAN8
    STIRFAN9
    STIRFAN10
    STIRFAN11
    STIRFAN12
    STIRFAN13
    STIRFAN14
    STIRFAN15
    COOL1
    COOL2
    COOL3
    COOL4
    COOL_PAD1
    COOL_PAD2
    COOL_PAD3
    COOL_PAD4
    FOGGER1
    FOGGER2
    FOGGER3
    FOGGER4
    CURT1_Op
    CURT1_Cl
    CURT2_Op
    CURT2_Cl
    CURT3_Op
    CURT3_CL
    CURT4_OP
    CURT4_CL
    EXT_SYS1
    EXT_SYS2
    EXT_SYS3
    EXT_SYS4
    TUNNEL_OP
    TUNNEL_CL
    INLET_OP
    INLET_CL
    FEEDER
    LIGHT
    AUGER1
    AUGER2
    ALARM_NC
    WATER_MAIN
    WATER_BYPASS
    WATER_LINE1
    WATER_LINE2
    WATER_LINE3
    WATER_LINE4
    WATER_LINE5
    WATER_LINE6
    WATER_LINE7
    WATER_LINE8
    WATER_LINE9
    WATER_LINE10
    ''' <summary>
    ''' AS_RELAY_1 = 85 directly follows WATER_LINE10, and AS_RELAY_40 is set explicitly to 162,
    ''' which leaves the values between them unnamed.
    ''' </summary>
    AS_RELAY_1 = 85
    AS_RELAY_40 = 162
End Enum
