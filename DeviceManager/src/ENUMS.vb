' Declares the shared enumerations for IO type, connection status, relay mode, IO state and card
' type, plus the attribute structure that describes one device group before the group is built.
Imports DalnoMex

Public Enum enumIOType As Byte
    Relay
    AnalogOutput
    ALL
End Enum


Public Enum DeviceStatus
    Connected
    Disconnected
End Enum

Public Enum RELAY_MODE As Byte
    Manual
    Auto
End Enum


Public Enum IO_STATE
    IO_Off
    IO_On
    IO_NotConnect
End Enum

Public Enum CARD_TYPE
    NOT_AVAILABLE
    NORMALY_OPEN
    NORMALY_CLOSE
    WINTCH
    EMERGENCY
    CURRENT_SENSE
End Enum

Public Structure structDeviceGroupAttribute
    Dim GroupID As Byte
    Dim TotalDevicesInGroup As Int16
    Dim GroupIOType As enumIOType

    ''' <summary>
    ''' TotalDevicesInGroup arrives as Integer and is narrowed to Int16 when stored.
    ''' </summary>
    Public Sub New(ByVal GroupID As Byte, ByVal TotalDevicesInGroup As Integer, ByVal GroupIOType As enumIOType)
        Me.GroupID = GroupID
        Me.TotalDevicesInGroup = TotalDevicesInGroup
        Me.GroupIOType = GroupIOType
    End Sub
End Structure
