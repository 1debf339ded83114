Public Enum eCommType
    DirectCommunicationRNP
    DirectCommunicationMultiCom
    MultiComPortXML
    ' Not chosen by the host (a field left at 0): the direct link, searched by pinging each house.
    notDefine = DirectCommunicationRNP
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
