''' <summary>
''' Enumerator Hold definitions of the events raised by the communicator to the host project\dll
''' </summary>
Public Enum CommunicationEvents
    ''' <summary>The full connection to the device is complete, modem+IChip+CommunicationProtocol are all connected</summary>
    ConnectionProcessComplete

    ''' <summary>The disconnection process completed</summary>
    DisonnectionProcessComplete

    ''' <summary>ask caller to disconnect communication</summary>
    RequestToDisconnectCommunication

    ''' <summary>The connection has been shutdown, ending the ability to communicate to the device</summary>
    ConnectionShutDown

    ''' <summary>Event raised in case of invalid communication setup parameters</summary>
    InvalidConnectionSetup

End Enum
