' Holds shared limits, sizes and conversion factors for the broiler tables, such as AD_HUM used by
' TestHumidity and A_D_multiplier used by TestTemperature. It also has a factory for the
' last-100-weights table.
Imports SolnoLio
Imports DalnoMex
Public Module modConsts

    Public Const MAX_DAY As Short = 501               'ver 14.3.1.798
    Public Const MAX_DAY_NEW As Short = 360           '3025;#2459
    Public Const MAX_DAY_VER11 As Short = 299
    Public Const RELAY_LAYOUT As Integer = 28
    Public Const RELAY_LAYOUT_HP As Integer = 32
    Public Const AD_HUM As Double = 2.55

    Public Const A_D_multiplier As Double = 5.1
    ' # of fans to work at the same time
    Public Const TOTAL_STIR_FAN As Short = 15
    ' # of sensors to view
    Public Const SENSORS_NUM As Short = 18
    Public Const SENSORS_NUM_VER4 As Short = 19
    ' # of Heaters
    Public Const TOTAL_HEATERS As Short = 6
    Public Const TOTAL_RAD_HEATERS As Short = 8
    Public Const TOTAL_CURTAINS As Short = 4
    Public Const TOTAL_LIGHT As Short = 1

    Public Const MAX_SCREEN_ROW As Short = 23
    Public Const TOTAL_EXT_SYS As Short = 4

    Public Const ALARM_TYPE As Short = 121

    Public Const CURVE_SIZE As Short = 30

    'Last100Weights ' #3358
    Public Function Last100WeightsFactory(ByVal ControllerVersionMinor As Short, ByRef RelatedTables As List(Of Object)) As cAC2000Table
        RelatedTables.Add(New WeightPointer)
        Return New Last_100_Weights
    End Function


End Module
