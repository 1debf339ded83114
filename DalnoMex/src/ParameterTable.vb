''' <summary>
''' Implicit values run from General 0 to Silo2 10.
''' </summary>
Public Enum ParameterTable As Integer
    General
    TempSensor
    Consumption
    AvgWeight
    FeedInv
    DigitalOut
    AnalogOut
    HistoryTemp
    HistoryWeight
    Silo1
    Silo2
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Cycle = 11
    DimmerParametersList = 12
    EquipmentList = 13
    GrowDay = 14
    GrowNight = 15
    Other = 16
    RelayDevices = 17
    Sensors = 18
    t_module_analog = 19
    t_module_status_relay_out = 20
    t_parameter_value = 21
    t_temperature_sensors = 22
    TemperatureParametersList = 23
    WeightParametersList = 24
End Enum
