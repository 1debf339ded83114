' Declares the value structures and numbering used for a relay controller's settings. The
' structures hold settings for curtains, fans, heating and timers. The module fixes relay function
' codes, the choices each relay accepts, device counts and sensor indexes. There are no methods.
' The structures only carry values, and the enums decide which number means which choice.
#Region "Smart Curtain Open Close"

Public Structure SM_SET_Curtain
    Dim OpenDiff As Single
    Dim CloseDiff As Single
    Dim CloseWindSpeed As Single
    Dim delay As Short
    Dim MinOpen As Short
    Dim MaxOpen As Short
    Dim Step_Size As Short
    Dim ActiveFans As Short
    Dim WindDirFrom As Short
    Dim WindDirTo As Short
    Dim MinOpenWindSpeedIn As Short
    Dim MinOpenWindSpeedOut As Short
    Dim Min_Vent_Pos1 As Short
    Dim Min_Vent_Pos2 As Short
    Dim Min_Vent_Pos3 As Short
    Dim Min_Vent_Pos4 As Short
    Dim Min_Vent_Pos5 As Short
    Dim Min_Vent_Pos6 As Short
    Dim Min_Vent_Pos7 As Short
    ''' <summary>
    ''' Unlike the other fields, this is an array reference and stays Nothing until it is allocated.
    ''' Copying the structure copies only the reference, so both copies share one array.
    ''' </summary>
    Dim Min_Vent_Pos_ForFan As Short()
End Structure

#End Region

#Region "Fans"

Public Structure SM_VAR_FAN
    Dim Diff As Single
    Dim Band_Width As Single
    Dim MV_Off As Single
    Dim Volt_Min As Single
    Dim Volt_Max As Single
    Dim min As Short
    Dim max As Short
    Dim MV_FromDay As Short
End Structure
#End Region

#Region "A\C"
Public Structure SM_VAR_HEAT
    Dim Diff_On As Single
    Dim Diff_Off As Single
    Dim Band_Width As Single
    Dim Volt_Min As Single
    Dim Volt_Max As Single
    Dim Sensor As Short
    Dim min As Short
    Dim max As Short
End Structure

#End Region

#Region "Timer"


Public Structure SM_TIMER
    Dim FromTime As Short
    Dim ToTime As Short
    Dim TimeOn As Short
    Dim TimeOff As Short
End Structure

#End Region

Public Module modConst
' Monitor commands of the Smart controller that have no table of their own; history indexes
' are read next to the sensors history (15).
Public Enum COMODO_MONITOR_COMMAND As Short
    READ_HISTORY_INDEXS = 16
End Enum

Public Const TOTAL_RELAYS As Short = 10
''' <summary>
''' This is not a constant but a writable module field. It starts at 0 and is shared by all code in
''' the program.
''' </summary>
Public TOTAL_DEVICES_GROUPS As Byte
Public Const TOTAL_TEMP_SENSOR As Short = 3
Public Const TOTAL_ANALOG_OUT As Short = 4

#Region "Smart Curtain Open Close"

Public Const SM_CUR_POS As Short = 2

#End Region

#Region "Fans"
Public Const SM_NUM_FANS As Short = 8
#End Region

Public Const SM_NONE As Short = 100
Public Const SM_FAIL As Short = 101
Public Const SM_HUM_FAIL As Short = -10
Public Const SM_TOTAL_CURTAIN As Byte = 2
Public Const SM_HIS_SIZE As Short = 50

''' <summary>
''' These codes cannot be swapped with the per-relay enums below. For example, MV_FAN is 3 here but
''' 2 in DevicesGroupsRelay2, so converting between them needs a mapping by name.
''' </summary>
Public Enum SmartRelay As Byte

    NONE = 0
    HEAT2 = 1   'Or  fans
    HEAT3 = 2   'Or LIGHT 
    MV_FAN = 3 'For Smart6
    FAN = 4
    CURT1 = 5    'For Curt1
    CURT2 = 6   'For Curt2
    LIGHT = 7
    ALARM = 8
    COOL = 9
    TIMER = 10
    VAR_SPEED_FAN = 11


End Enum

''' <summary>
''' Each DevicesGroupsRelay enum lists the choices one relay accepts. Each uses NONE as 0 and
''' numbers its own choices from 1.
''' </summary>
Public Enum DevicesGroupsRelay1 As Byte

    NONE = 0
    HEAT2 = 1   'Or  fans
    MV_FAN = 2

End Enum

Public Enum DevicesGroupsRelay2 As Byte

    NONE = 0
    HEAT3 = 1   'Or LIGHT 
    MV_FAN = 2 'For Smart6
    TIMER = 3
    LIGHT = 4

End Enum

Public Enum DevicesGroupsRelay3 As Byte

    NONE = 0
    COOL = 1
    FAN = 2

End Enum

Public Enum DevicesGroupsRelay4 As Byte

    NONE = 0
    CURT1 = 1    'For Curt1
    FAN = 2

End Enum

Public Enum DevicesGroupsRelay5 As Byte

    NONE = 0
    CURT2 = 1   'For Curt2
    FAN = 2
    TIMER = 3

End Enum


Public Enum DevicesGroupsRelay6 As Byte

    NONE = 0
    ALARM = 1

End Enum

Public Enum DevicesGroupsRelay7Smart10 As Byte

    NONE = 0
    FAN = 1

End Enum

Public Enum DevicesGroupsRelay8Smart10 As Byte

    NONE = 0
    FAN = 1
    LIGHT = 2

End Enum

Public Enum SMART_ANALOG1 As Byte

    NONE = 0
    VARFAN1 = 1

End Enum

Public Enum SMART_ANALOG2 As Byte

    NONE = 0
    VARFAN2 = 1
    VARHEAT = 2

End Enum


Public Enum VAR_BY_FAN

    ''' <summary>
    ''' The enum sets no values, so SPEED is 0 and CYCLE is 1.
    ''' </summary>
    [SPEED]
    CYCLE

End Enum

''' <summary>
''' This enum starts at 1, so Timer3 is 3, matching NOF_TIMERS_DEVICES. Curtains and Lights start at
''' 0 instead.
''' </summary>
Public Enum Timers

    Timer1 = 1
    Timer2
    Timer3

End Enum


Public Enum Curtains

    Curtain1
    Curtain2

End Enum

Public Enum Lights

    Light1
    Light2
    Light3
    Light4
    Light5

End Enum

''' <summary>
''' The first three entries take 0 to 2, matching TOTAL_TEMP_SENSOR. OutsideTemeratureSensor,
''' AverageTemerature and TargetTemperature take 3 to 5.
''' </summary>
Public Enum TemeratureSensors

    TemeratureSensor1
    TemeratureSensor2
    TemeratureSensor3
    OutsideTemeratureSensor
    AverageTemerature
    TargetTemperature

End Enum

Public Enum MV_FAN

    Fan1 = 1
    Fan2

End Enum

''' <summary>
''' Numbering continues from MV_FAN, running from Fan3 as 3 to Fan9 as 9, so no value is shared with
''' Fan1 or Fan2.
''' </summary>
Public Enum ON_OFF_FAN

    Fan3 = 3
    Fan4
    Fan5
    Fan6
    Fan7
    Fan8
    Fan9

End Enum

Public Const NOF_VAR_FANS_DEVICES As Byte = 2
Public Const NOF_MV_FANS_DEVICES As Byte = 2
Public Const NOF_ON_OFF_FANS_DEVICES As Byte = 8

Public Const NOF_CURTAINS_DEVICES As Byte = 2
Public Const NOF_TIMERS_DEVICES As Byte = 3
Public Const NOF_LIGHTS_DEVICES As Byte = 5
Public Const NOF_FLOOR_HEAT_DEVICES As Byte = 1
Public Const NOF_ROOM_HEAT_DEVICES As Byte = 1
Public Const NOF_CURTAIN_OPEN_DEVICES As Byte = 2
Public Const NOF_CURTAIN_CLOSE_DEVICES As Byte = 2
Public Const NOF_ALARM_DEVICES As Byte = 1
Public Const NOF_COOL_DEVICES As Byte = 1

Public Const NA As Integer = &H1
Public Const NOF_POINT_CURVE2 As Byte = 2
Public Const NOF_POINT_CURVE4 As Byte = 4

''' <summary>
''' The values run 0, 1, 2 in order, so an unset field of this type reads as NoCycle.
''' </summary>
Public Enum CycleStatus

    NoCycle
    CycleOff
    CycleOn

End Enum

End Module
