''' <summary>
''' These are plain values, not flags. IS_RELAY_OR_ANALOG_OUT is 5, not IS_RELAY Or
''' IS_ANALOG_OUT, which is 3.
''' </summary>
Public Enum OutputDeviceTypeIs As Byte
    NONE
    IS_DEVICE
    IS_RELAY
    IS_ANALOG_OUT
    IS_TEMPERATURE_ZONE
    IS_RELAY_OR_ANALOG_OUT
    IS_ANALOG_OUT_OR_COMM
    IS_RELAY_ANALOG_OUT_OR_COMM
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    ' The device types a relay can serve, as the relay layout lists its groups.
    ODC = IS_RELAY_ANALOG_OUT_OR_COMM
    ODT = IS_RELAY
    OHT = IS_RELAY_OR_ANALOG_OUT
End Enum
