''' <summary>
''' Unit choices for capacity, length, pressure, rain, speed, temperature, fluid volume and weight,
''' each numbered from 0. Only pressure has a NONE value, which is 5.
''' </summary>
Public Enum eCapacityUnits
    m3h = 0
    CFM = 1
End Enum

Public Enum eLengthUnits
    METERIC = 0
    NON_METRIC = 1
End Enum

Public Enum ePressureUnits
    MILIBAR = 0
    INWC = 1
    PASCAL = 2
    CMWC = 3
    MMWC = 4
    NONE = 5
End Enum

Public Enum eRainUnits
    MM = 0
    INCH = 1
End Enum

Public Enum eSpeedUnits
    KM_H = 0
    MILE_H = 1
    M_SEC = 2
    FEET_SEC = 3
    FEET_MIN = 4
End Enum

Public Enum eTempUnits
    Celsius = 0
    Fahrenheit = 1
End Enum

Public Enum eVolumeFluidUnits
    Litter = 0
    Gallon = 1
End Enum

Public Enum eWeightUnits
    Kg = 0
    Lb = 1
End Enum
