' Declares the device contract the groups and managers work through, plus a two-value RELAY_CARD
' enumeration.
Imports DalnoMex

Public Interface IDevice

    ReadOnly Property GroupID As Integer
    ReadOnly Property IOType As enumIOType
    ReadOnly Property Number As Short
    ReadOnly Property ID As Integer
    Property IONumber As Integer
    ReadOnly Property IsConnected As Boolean
    Property IOState As IO_STATE
    Property IOMode As Byte
    Property CardType As Byte

End Interface


Public Enum RELAY_CARD
    Manual
    Auto
End Enum
