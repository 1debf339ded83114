''' <summary>
''' Byte-sized, so it fills the fourth byte of DeviceID.
''' </summary>
Public Enum DeviceIOType As Byte

    [None] = 0

    'input devices
    Relay = 1
    DigitalInput = 2
    AnalogOutput = 3
    AnalogInput = 4
    ScaleInput = 5

    'output devices
    COMM = 6
    GDO = 7
    TempDefAverage = 8      'Cecking GDO with all other GDO in setting file
End Enum
