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
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AINPUT = AnalogInput
    Analog_In = AnalogInput
    ANALOG_INPUT = AnalogInput
    ANALOG_OUT = AnalogOutput
    AnalogDevice = 9
    AnalogSensor = AnalogInput
    Digital_In = DigitalInput
    DIGITAL_INPUT = DigitalInput
    DigitalSensor = DigitalInput
    DINPUT = DigitalInput
    DO_PROGRAM_CHANNEL = 10
    DualInuput = 11
    EMPTY = None
    Input = 12
    IO_Temp = 13
    LightDimmer = AnalogOutput
    MDIRelay = 15
    Mega_Output = 16
    Other = LightDimmer
    OUTPUT = 18
    OUTPUT_DEVICE = 19
    OutputDevice = Relay
    Parameterized = 21
    VIRTUAL = 22
End Enum
