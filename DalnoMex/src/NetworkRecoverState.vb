''' <summary>
''' Network recovery steps, from a detected failure at 0 through abort at 4.
''' </summary>
Public Enum NetworkRecoverState As Integer
    Network_Failure_Detected
    Try_To_Reconnect
    Connected
    Done
    Abort
End Enum
