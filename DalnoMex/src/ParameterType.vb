''' <summary>
''' Four parameter kinds, from status 0 through history 3, in declared order.
''' </summary>
Public Enum ParameterType As Integer
    Status
    Sensor
    Active
    History
End Enum
