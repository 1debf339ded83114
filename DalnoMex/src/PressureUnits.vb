''' <summary>
''' NONE is 5, not 0, so an unset unit reads as MILIBAR.
''' </summary>
Public Enum PressureUnits As Byte
    MILIBAR = 0
    INWC = 1
    PASCAL
    CMWC
    MMWC
    NONE
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CM_WATER = CMWC
    DONT_CARE_PRESSURE_UNITS = NONE
    eNone = NONE
    INCH_WATER = INWC
    InchHg = 6
    InchWC = INWC
    InH20 = INWC
    inH2O = INWC
    iwg = INWC
    KG = 7
    KgCm2 = 8
    kP = 9
    ' The engine's default unit for Platinum tables, which keep pressures in pascals.
    Kpa = PASCAL
    mbar = MILIBAR
    MM_WATER = MMWC
    mmHg = 11
    NCm2 = 12
    NOT_RELEVANT = NONE
    onlyDigitals = 13
    pa = PASCAL
    psi = 14
    U7 = 15
End Enum
