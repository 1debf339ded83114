' Shared helpers that convert between raw integer device IDs and DeviceID structures, plus
' constants and the attribute structures passed between managers.
Imports DalnoMex

Public Module mdlDefinition

    Friend g_ID As DeviceID

    Public NOT_EXIST_IO As Int32 = &HFFFF00
    Public NOT_CONNECTED_IO As Int32 = 1
    Public GROUP_NONE As Byte = 0
    ''' <summary>
    ''' Wraps a raw ID so callers can read its GroupID to find the owning group.
    ''' </summary>
    Public Function DeviceIDParser(ByVal DeviceID As Integer) As DeviceID
        Dim ID As DeviceID
        ID.DeviceID = DeviceID
        Return ID
    End Function
    ''' <summary>
    ''' Callers build from group ID, number and IO type, then read DeviceID as the key devices are
    ''' stored under.
    ''' </summary>
    Public Function DeviceIDBuilder(ByVal DeviceGroupID As Byte, ByVal DeviceNumber As Int16, ByVal DeviceIOType As enumIOType) As DeviceID
        Dim ID As DeviceID
        ID.GroupID = DeviceGroupID
        ID.DeviceNumber = DeviceNumber
        ID.IOType = DeviceIOType
        Return ID
    End Function
End Module

Public Structure structDeviceAttibute
    Dim DeviceID As Integer
    Dim IONumber As Integer
End Structure
Public Structure structIOAttribute
    Dim DeviceGroupName As String
    Dim DeviceID As DeviceID
    Dim IONumber As Integer
    Dim IOState As IO_STATE
    Dim IOMode As RELAY_MODE
    Dim CardType As CARD_TYPE
    Dim IOStatus As DeviceStatus
End Structure
