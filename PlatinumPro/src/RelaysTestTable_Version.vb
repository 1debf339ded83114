' Declares plain value structures for settings tables, each a fixed sequence of byte, short,
' integer and single fields. Field order and widths define the layout, so reordering or resizing a
' field changes every later offset. Some structures are limited to this assembly and others are
' public.
Imports SolnoLio
Imports DalnoMex

#Region " Plant Pro Tables Classes "

Friend Structure AtticPressure_Struct
    Public LowTarget As Single
    Public HighTarget As Single
End Structure

Friend Structure CoolPad_Struct
    Public Day As Short
    Public start As Short
    Public P_End As Short
    Public To_Hum As Short
    Public P_On As Short
    Public Off As Short
    Public From_Temp As Single
End Structure

Friend Structure ExtraSystems_Struct
    Public Start_Time As Short
    Public End_time As Short
    Public From_Hum As Short
    Public To_Hum As Short
    Public On_Sec As Short
    Public Off_Sec As Short
    Public From_Temp As Single
    Public To_Temp As Single
End Structure

''' <summary>
''' The dummy byte fills the gap after feeder, so drinker starts at offset 4 (2-byte day, then two
''' bytes).
''' </summary>
Friend Structure FeederAndDrinkers_Struct
    Public day As Short
    Public feeder As Byte
    Public dummy As Byte
    Public drinker As Short
    Public feed_line As Short
End Structure

Friend Structure MinMaxLevelByTime_Struct
    Public min As Byte
    Public max As Byte
    Public From As Short
End Structure

''' <summary>
''' Day plus four single bytes makes 6 bytes; dummy completes the group of four.
''' </summary>
Friend Structure MinMaxLevelDay_Struct
    Public Day As Short
    Public cold_min As Byte
    Public min As Byte
    Public max As Byte
    Public dummy As Byte
End Structure

Friend Structure MinimumVentTimer_Struct
    Public Day As Short
    Public Onn As Short
    Public Off As Short
    Public curtains_min As Byte
    Public curtains_max As Byte
End Structure

Friend Structure PressureStandard_Struct
    Public Low_Set As Single
    Public High_Set As Single
    Public Low_Alarm As Single
    Public High_Alarm As Single
End Structure

Friend Structure Serial_Struct
    Public Baud_Rate As Byte
    Public Identity As Byte
End Structure

''' <summary>
''' Dummy follows the one-byte Fans_Delay so the short fields start at offset 2.
''' </summary>
Public Structure Sys_EmergencySet_Struct
    Public Fans_Delay As Byte
    Public Dummy As Byte
    Public MV_Day_1_On As Short
    Public MV_Day_1_Off As Short
    Public MV_Day_50_On As Short
    Public MV_Day_50_Off As Short
    Public Backup_Low_Diff As Single
    Public Back_High_Diff As Single
End Structure

Public Structure Sys_FeedersAndDrinkers_Struct
    Public feed_of_line As Byte
    Public feeder_time As Byte
    Public drinker_time As Byte
    Public feed_line_time As Byte
    Public adjust_time As Short
End Structure

Public Structure Sys_Foggers_Struct
    Public FoggMinLevel As Byte
    Public FoggMaxLevel As Byte
    Public Foog_Temp_Hyst As Single
    Public Foog_Hum_Hyst As Single
End Structure

''' <summary>
''' Holds the same two hysteresis values and fogging levels as Sys_Foggers_Struct, plus Fogg_Diff
''' and EnableRotation, with the singles first, so the two layouts are not interchangeable.
''' </summary>
Public Structure Sys_Foggers_Struct_Ver2
    Public Foog_Temp_Hyst As Single
    Public Foog_Hum_Hyst As Single
    Public Fogg_Diff As Single
    Public FoggMinLevel As Byte
    Public FoggMaxLevel As Byte
    Public EnableRotation As Byte
End Structure

''' <summary>
''' Five single-byte fields come before the shorts, so SignalBefore starts at offset 5.
''' </summary>
Public Structure Sys_Light_Struct
    Public Sunrise As Byte
    Public Sunset As Byte
    Public SpikeAdd As Byte
    Public Signal As Byte
    Public Sensor As Byte
    Public SignalBefore As Short
    Public SignalDuring As Short
    Public SpikeDay As Short
    Public SpikeCycle As Short
    Public SpikeTime As Short
    Public LightBandLux As Byte
    Public IncreaseIntervalTime As Byte
    Public DecreaseIntervalTime As Byte
End Structure

Public Structure Sys_MinVent_Struct
    Public Curtain As Byte
End Structure

Public Structure Sys_Nest_Struct
    Public OpenTime As Short
    Public CloseTime As Short
    Public Mode As Byte
End Structure

Public Structure Sys_STD_Curtain_Struct
    Public StepsDelay As Short
    Public MinPosition As Byte
    Public StepSizePercent As Byte
End Structure

''' <summary>
''' Three byte settings and Dummy fill 4 bytes, so the single fields start at offset 4.
''' </summary>
Public Structure Sys_TempCurve_Struct
    Public Min_Tun_Fan_On As Byte
    Public Min_Heater As Byte
    Public Temp_Comp_Percent As Byte
    Public Dummy As Byte
    Public Offset As Single
    Public Reminder As Single
    Public Target_Hyst As Single
    Public Heater_Hyst As Single
    Public Fast_Cool_respond As Single
    Public Non_Brood_diff As Single
End Structure

Friend Structure TunnelPressure_Struct
    Public LowTarget As Single
    Public HighTarget As Single
    Public LowAlarm As Single
    Public HighAlarm As Single
End Structure

''' <summary>
''' Only structure here with an Integer, a 4-byte DeviceID ahead of two singles.
''' </summary>
Friend Structure WindCalibration_Struct
    Public DeviceID As Integer
    Public Direction As Single
    Public Factor As Single
End Structure

#End Region
