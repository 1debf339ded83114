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
End Enum
