' Relay manager that layers relay-named accessors over clsIOTypeManager. Each member parses the
' group ID from the device ID, finds that group and reads or writes the device there, so an ID
' whose group is absent throws KeyNotFoundException.
Imports DalnoMex

Friend Class clsRelayDeviceManager
    Inherits clsIOTypeManager

    Sub New(ByVal DevicesGroups() As structDeviceGroupAttribute)
        MyBase.New(DevicesGroups)
    End Sub
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Setting goes through the group's DeviceState, so the active relay list stays in step.
    ''' </summary>
    Friend Property RelayStatus(ByVal DeviceID As Integer) As IO_STATE
        Get
            Return m_listObjGroups(DeviceIDParser(DeviceID).GroupID).Device(DeviceID).IOState
        End Get
        Set(ByVal value As IO_STATE)
            m_listObjGroups(DeviceIDParser(DeviceID).GroupID).DeviceState(DeviceID) = value
        End Set
    End Property
    Friend Property RelayNumber(ByVal DeviceID As Integer) As Integer
        Get
            Return m_listObjGroups(DeviceIDParser(DeviceID).GroupID).Device(DeviceID).IONumber
        End Get
        Set(ByVal Value As Integer)
            ' Writes the device's IONumber directly, which sets its connected status but bypasses
            ' the group's connected list and the IO release done by ConnectDeviceToRelay.
            m_listObjGroups(DeviceIDParser(DeviceID).GroupID).Device(DeviceID).IONumber = Value
        End Set
    End Property
    Friend Property RelayMode(ByVal DeviceID As Integer) As RELAY_MODE
        Get
            Return m_listObjGroups(DeviceIDParser(DeviceID).GroupID).Device(DeviceID).IOMode
        End Get
        Set(ByVal Value As RELAY_MODE)
            ' RELAY_MODE is passed to the Byte-typed IOMode, so clsRelay stores it back as a
            ' RELAY_MODE.
            m_listObjGroups(DeviceIDParser(DeviceID).GroupID).Device(DeviceID).IOMode = Value
        End Set
    End Property
    Friend ReadOnly Property TotalRelays() As Integer
        Get
            Return TotalNumberOFIOs()
        End Get
    End Property
    Friend Sub ConnectDeviceToRelay(ByVal DeviceID As Integer, ByVal RelayNumber As Integer, Optional ByVal IOState As IO_STATE = IO_STATE.IO_Off)
        ' ConnectDeviceToIO leaves the relay IO_Off through the group's default, so the requested
        ' state is applied afterwards.
        ConnectDeviceToIO(DeviceID, RelayNumber)
        UpdateDeviceRelayState(DeviceID, IOState)
    End Sub
    Friend Sub DisconnectDeviceToRelay(ByVal DeviceID As Integer)
        DisconnectDeviceFromIO(DeviceID)
    End Sub
    Friend Sub UpdateDeviceRelayState(ByVal DeviceID As Integer, ByVal RelayState As IO_STATE)
        m_listObjGroups.Item(DeviceIDParser(DeviceID).GroupID).DeviceState(DeviceID) = RelayState
    End Sub
    Friend Sub UpdateDeviceRelayMode(ByVal DeviceID As Integer, ByVal RelayMode As RELAY_MODE)
        m_listObjGroups.Item(DeviceIDParser(DeviceID).GroupID).Device(DeviceID).IOMode = RelayMode
    End Sub
    ''' <summary>
    ''' -1 sums active relays across all groups; any other ID returns that group's count, or 0 when
    ''' no group has it. For groups with 2 and 3 active relays, -1 gives 5.
    ''' </summary>
    Friend Function NumberOfActiveRelays(Optional ByVal GroupID As Integer = -1) As Integer
        Dim i As Integer = 0
        For Each objDeviceGroup As clsDeviceGroup In m_listObjGroups.Values
            If GroupID = -1 Then
                i += objDeviceGroup.NumberOfActiveDevices
            ElseIf objDeviceGroup.GroupID = GroupID Then
                Return objDeviceGroup.NumberOfActiveDevices
            End If
        Next
        Return i
    End Function
End Class
