''' <summary>
''' Enumerations shared by the broiler controller code. They cover controller subtype, the role of
''' an analog output, bird sex, temperature sensor range, ventilation mode, history view columns and
''' their groups, scale numbering, how min/max values are defined, and mortality kinds. Members
''' without explicit values count up from the previous one.
''' </summary>
Public Enum ACControllerSubType
    AC_BROILER = 0
    AC_PULLET = 1
End Enum


Public Enum AnalogOutput
	None
	VariableFan
	Light
	VariableHeat
	VariableFan2
End Enum
Public Enum BirdSex
	Male
	Female
End Enum

Public Enum SensorsTemperatureLimits
    ST_LIMIT_MINUS_10_TO_40
    ST_LIMIT_0_TO_50
    ' The fixed limit of controllers from major version 8 on; the tables treat it as any limit but 0.
    TwoToThirtyC
End Enum

Public Enum Vent_Mode
    MinimumVent
    Tunnel
End Enum

Public Enum HISTORY_VIEW_ITEMS
    GROWTH_DAY = 0
    HISTORY_TIME
    LEVEL
    TARGET_TEMP
    HOUSE_TEMP_MIN
    HOUSE_TEMP_AVG
    HOUSE_TEMP_MAX

    TEMP_1_MIN
    TEMP_1_AVG
    TEMP_1_MAX
    TEMP_2_MIN
    TEMP_2_AVG
    TEMP_2_MAX
    TEMP_3_MIN
    TEMP_3_AVG
    TEMP_3_MAX
    TEMP_4_MIN
    TEMP_4_AVG
    TEMP_4_MAX
    TEMP_5_MIN
    TEMP_5_AVG
    TEMP_5_MAX
    TEMP_6_MIN
    TEMP_6_AVG
    TEMP_6_MAX
    TEMP_7_MIN
    TEMP_7_AVG
    TEMP_7_MAX
    TEMP_8_MIN
    TEMP_8_AVG
    TEMP_8_MAX
    TEMP_9_MIN
    TEMP_9_AVG
    TEMP_9_MAX
    TEMP_10_MIN
    TEMP_10_AVG
    TEMP_10_MAX
    TEMP_11_MIN
    TEMP_11_AVG
    TEMP_11_MAX
    TEMP_12_MIN
    TEMP_12_AVG
    TEMP_12_MAX
    TEMP_13_MIN
    TEMP_13_AVG
    TEMP_13_MAX

    OUTSIDE_MIN
    OUTSIDE_AVG
    OUTSIDE_MAX

    HUMIDITY_IN_MIN
    HUMIDITY_IN_AVG
    HUMIDITY_IN_MAX

    HUMIDITY_OUT_MIN
    HUMIDITY_OUT_AVG
    HUMIDITY_OUT_MAX

    WINDSPEED_AVG
    WINDSPEED_MAX
    WINDDIR_AVG
    WATER_CON
    FEED_CON
    CO2_MIN
    CO2_AVG
    CO2_MAX

    ''' <summary>
    ''' Its value, 63, equals the number of members declared before it.
    ''' </summary>
    BROWSER_ITEMS
End Enum

Public Enum HISTORY_VIEW_ITEMS_GROUP
    NUMBER = 0
    DAY = 10
    ''' <summary>
    ''' Takes 11 from DAY, so WATER and FEED below become 13 and 14, while TEMPERATURE sits at 2 out
    ''' of sequence.
    ''' </summary>
    TIME
    TEMPERATURE = 2
    HUMIDITY = 12
    WATER
    FEED
End Enum

Public Enum SCALES
    SCALE_1 = 0
    SCALE_2
End Enum

Public Enum MinMaxDefinition
    BY_TIME = 0
    BY_DAY
End Enum

Public Enum MortalityTypes
    Mortality
    Culled
    Total
End Enum
