' Imports the DalnoMex and SolnoLio namespaces and declares plain value structures that group
' related settings, using Single for fractional bounds and Short for whole-number values such as
' days, times, seconds and positions.
#Region "Imports"  


  Imports DalnoMex
Imports SolnoLio

#End Region 

#Region "Temporary Definitions" 

''' <summary>
''' Visual Basic structures default to sequential layout, so each structure's fields keep their
''' declared order in memory.
''' </summary>
Public Structure SM_COOLING
    Dim Temp_On As Single
    Dim Temp_Off As Single
    Dim To_Hum As Short
    Dim On_Sec As Short
    Dim Off_Sec As Short
End Structure

Public Structure SM_FLOOR_HEAT
    Dim Temp_On As Single
    Dim Temp_Off As Single
    Dim Sensor As Short
End Structure

Public Structure SM_INLET
    Dim Volt_Min As Single
    Dim Volt_Max As Single
    Dim Min_Open As Short
    Dim Max_Open As Short
    Dim Fan2_Pos As Short
End Structure

Public Structure SM_LIGHT
    Dim FromTime As Short
    Dim ToTime As Short
    Dim LightOn As Short
    Dim LightOff As Short
End Structure

''' <summary>
''' FromDay is a Short day number, while the three bounds are fractional Single values.
''' </summary>
Public Structure SM_MV_FAN
    Dim MV_Off As Single
    Dim TemperatureOn As Single
    Dim TemperatureOff As Single
    Dim FromDay As Short
End Structure

''' <summary>
''' FromDay/ToDay and FromTime/ToTime are paired as range ends, next to the Single band,
''' temperature-difference and wind-speed limits.
''' </summary>
Public Structure SM_NATURAL_CON
    Dim TemperatureBand As Single
    Dim LoTemperatureDiff As Single
    Dim HiTemperatureDiff As Single
    Dim LoOutTemperatureDiff As Single
    Dim HiOutTemperatureDiff As Single
    Dim MaxWindSpeedEnter As Single
    Dim ExitWindSpeed As Single
    Dim FromDay As Short
    Dim ToDay As Short
    Dim FromTime As Short
    Dim ToTime As Short
End Structure

Public Structure SM_ON_OFF_FAN
    Dim Temp_On As Single
    Dim Temp_Off As Single
End Structure

Public Structure SM_ROOM_HEAT
    Dim Temp_On As Single
    Dim Temp_Off As Single
End Structure

#End Region 
