Public Enum SmartVentMode
    MinimumVent = 0
    Natural = 1
    Tunnel = 2
End Enum

Public Enum TemperatureSensor3Function
    AsTemperatureSensor3 = 0
    AsOutTemperatureSensor = 1
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Disabled = 2
    Outside_Temp_Mode = 3
End Enum

''' <summary>
''' Bit flags 1, 2 and 4. Only MIN_VENT_MODE follows SmartVentMode's numbering.
''' </summary>
Public Enum SmmartMode
    MIN_VENT_MODE = (1 << SmartVentMode.MinimumVent)
    TUNNEL_MODE = (1 << 1)
    NATURAL_MODE = (1 << 2)
End Enum
