''' <summary>
''' Starts at 0, so an unset field reads as Far2Cel_05.
''' </summary>
Public Enum Temperatures As Short
  Far2Cel_05 = 0
  Far2Cel_1
  Far2Cel_2

End Enum

Public Enum InputDeviceTypeIs As Byte
  NONE
  IS_DIGITAL_IN
  IS_ANALOG_IN
  IS_SCALE
  ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
  ' The device types the devices manager lists for a card kind, where a number on the output side
  ' reads as an OutputDeviceTypeIs.
  GCA = OutputDeviceTypeIs.IS_RELAY_OR_ANALOG_OUT
  GCH = OutputDeviceTypeIs.IS_ANALOG_OUT_OR_COMM
  ILC = IS_DIGITAL_IN
  ILT = IS_ANALOG_IN
  MAM = OutputDeviceTypeIs.IS_RELAY_ANALOG_OUT_OR_COMM
  PIT = OutputDeviceTypeIs.IS_ANALOG_OUT
End Enum

Public Enum LengthUnits As Byte
    METERIC
    NON_METRIC
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Centimeter = METERIC
    cm = METERIC
    Inches = NON_METRIC
    M = METERIC
    meters = METERIC
    Metric = METERIC
    Milimeter = METERIC
    NoneMetric = NON_METRIC
End Enum


Public Enum LevelControl As Short
  CM_ByDay = 0
  CM_ByDayCurve
  CM_ByTime
  CM_SoftMin
  CM_ByWeight
  CM_NONE
  ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
  Level5 = 6
  by_Soft = CM_SoftMin
  by_weight = CM_ByWeight
  MINMAX_SET_POINT_BASE = 7
  MINMAX_BY_WEIGHT = 8
End Enum

Public Enum FAN_PRESSURE As Byte
    e0_05 = 0
    e0_10 = 1
    e0_15 = 2
    e0_20 = 3
End Enum

''' <summary>
''' eLAST_FAN_PRILE equals 6, the count of profiles. Add new profiles before it.
''' </summary>
Public Enum FAN_PROFILE As Byte
    eHR_51 = 0
    eHO_51 = 1
    eHE_51 = 2
    eHO_55 = 3
    eHR_55 = 4
    eHE_55 = 5
    eLAST_FAN_PRILE
End Enum

Public Enum IS_NATURAL As Byte
    NO = 0
    YES
End Enum


Public Enum HouseDimention
    CenterHigh
    SecondHigh
    BaseLength
    TotalArea
End Enum

Public Enum HistoryEventsEvent As Integer
    Empty
    PowerLoss
    Reset
    ColdStart
    TableChg
    FullHouse
    EmptyHouse
End Enum

''' <summary>
''' Version and Size are ByRef outputs filled for the given CommandId.
''' </summary>
Public Delegate Sub FuncGetTableSizeAndVersion(ByVal CommandId As Short, ByRef Version As Integer, ByRef Size As Integer)
