''' <summary>
''' Hold the current state information of the communicator
''' </summary>
Public Enum CommunicationStatus
    ''' <summary>status is connecting</summary>
    Connecting

    ''' <summary>status is connected</summary>
    Connected

    ''' <summary>status is receiving</summary>
    Receiving

    ''' <summary>status is transmitting</summary>
    Tansmiting

    ''' <summary>status is disconnecting</summary>
    Disconnecting

    ''' <summary>status is disconnected</summary>
    Disconnected

    ''' <summary>status is idle</summary>
    Idle
End Enum
