' Switch card kinds as a byte-sized enum, and switch states including auto and not connected.
Imports System.Reflection

<Obfuscation(Exclude:=True)>
Public Enum eSwitchCardType As Byte
    [NOT_AVAILABLE] = 0
    [NORMALY_OPEN] = 1
    [NORMALY_CLOSE] = 2
    [WINTCH] = 3
    [EMERGENCY] = 4
    [CURRENT_SENSE] = 5
End Enum

Public Enum eSwitchStatus
    SW_OFF = 0
    SW_ON = 1
    SW_AUTO = 2
    SW_NOT_CONNECTED = 3
End Enum
