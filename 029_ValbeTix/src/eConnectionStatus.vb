Public Enum eCommType
    DirectCommunicationRNP
    DirectCommunicationMultiCom
    MultiComPortXML
    ' Not chosen by the host: clsSite then opens the multi-COM communication.
    notDefine = -1
End Enum

''' <summary>
''' Values are fixed explicitly, and Unknown is 3, not zero.
''' </summary>
Public Enum eConnectionStatus
    Offline = 0
    Connected = 1
    Disconnected = 2
    Unknown = 3
End Enum
