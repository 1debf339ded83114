''' <summary>
''' Names that the tables of this part use and no file holds. Only the members
''' the tables use are here.
''' </summary>
Public Enum eTableID As Short
    ' ControlPressure: 15 is the free number among the climate setting commands (10 to 17).
    Tableii_Pressure = 15
End Enum

''' <summary>History record types: the temperature history is command 58, as SensorsHistory and
''' NewVerHistoryTemperature_Ver8_13 use.</summary>
Public Enum Rectypes As Short
    htTemp = 58
End Enum

''' <summary>Controller module types that ControlPressure compares ControllerType with.</summary>
Public Enum eModuleType As Short
    Control_AH
    Control_OP
End Enum

''' <summary>Relay mode of a relay layout entry, as RelaysTest reads it (0 is manual).</summary>
Public Enum Mode As Byte
    Manual
    Auto
End Enum
