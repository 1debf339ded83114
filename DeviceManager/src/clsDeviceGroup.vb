' Holds one group's devices keyed by device ID, built at construction from the group attribute
' through DeviceFactory. Two side lists track which device IDs are connected to an IO and which
' are switched on, and they stay in step only when changes go through ConnectDevice,
' DisconnectDevice and DeviceState. ContainIO stores its match in a shared field that IOAttribute
' returns, so they must be called in that order.
Imports DalnoMex

Partial Public Class clsDeviceGroup

    Private m_intGroupID As Byte
    Private m_strGroupName As String
    Private m_intGroupTotalDevices As Int16
    Private m_enumGroupIOType As enumIOType

    Private m_listObjDevices As New SortedList(Of Integer, IDevice)
    ''' <summary>
    ''' Device IDs currently connected to an IO, added once by ConnectDevice and removed by
    ''' DisconnectDevice.
    ''' </summary>
    Private m_intNumberOfConnectedDevices As New List(Of Integer)
    Private m_structIOAttribute As structIOAttribute
    Private m_objDeviceFactory As New DeviceFactory
    Private m_objGroupIDsTranslator As Func(Of Byte, String)

    Friend ReadOnly Property GroupName As String
        Get
            Return m_strGroupName
        End Get
    End Property
    Friend ReadOnly Property GroupID As Byte
        Get
            Return m_intGroupID
        End Get
    End Property
    Friend ReadOnly Property GroupExist(Optional ByVal DeviceNumber As Short = -1) As Boolean
        Get
            ' -1 asks whether any device in the group is connected; any other number rebuilds that
            ' device's ID from group ID, number and IO type and checks that it is connected.
            If DeviceNumber = -1 Then
                Return m_intNumberOfConnectedDevices.Count > 0
            Else
                Return m_intNumberOfConnectedDevices.Contains(DeviceIDBuilder(m_intGroupID, DeviceNumber, m_enumGroupIOType).DeviceID)
            End If
        End Get
    End Property
    Friend ReadOnly Property Count As Integer
        Get
            Return m_listObjDevices.Count
        End Get
    End Property
    Friend ReadOnly Property Device(ByVal DeviceID As Integer) As IDevice
        Get
            Return m_listObjDevices(DeviceID)
        End Get
    End Property
    Friend ReadOnly Property DeviceExist(ByVal DeviceNumber As Short) As Boolean
        Get
            For Each objDevice As clsDevice In m_listObjDevices.Values
                With objDevice
                    If .Number = DeviceNumber And .IsConnected Then
                        Return True
                    End If
                End With
            Next
            Return False
        End Get
    End Property
    Friend Property DeviceState(ByVal DeviceID As Integer) As IO_STATE
        Get
            Return m_listObjDevices(DeviceID).IOState
        End Get
        Set(ByVal value As IO_STATE)
            ' Besides setting the device, keeps the active list in step: IO_On adds the ID once,
            ' IO_Off removes it, and IO_NotConnect leaves the list as it is.
            m_listObjDevices(DeviceID).IOState = value
            If m_listIntActiveRelays.Contains(DeviceID) Then
                If value = IO_STATE.IO_Off Then
                    m_listIntActiveRelays.Remove(DeviceID)
                End If
            Else
                If value = IO_STATE.IO_On Then
                    m_listIntActiveRelays.Add(DeviceID)
                End If
            End If
        End Set
    End Property
    Private m_listIntActiveRelays As New List(Of Integer)
    Friend ReadOnly Property NumberOfActiveDevices As Integer
        Get
            Return m_listIntActiveRelays.Count
        End Get
    End Property


    Sub New()
    End Sub
    ''' <summary>
    ''' Builds a new group of devices
    ''' </summary>
    ''' <param name="GroupAttribute">The group to build</param>
    Sub New(ByVal GroupAttribute As structDeviceGroupAttribute, ByVal DevicesGroupIDsTranslator As Func(Of Byte, String))
        m_intGroupID = GroupAttribute.GroupID
        m_objGroupIDsTranslator = DevicesGroupIDsTranslator
        ' The group ID must be stored before the translator is invoked, since the name is looked
        ' up from it.
        m_strGroupName = m_objGroupIDsTranslator.Invoke(m_intGroupID)
        m_intGroupTotalDevices = GroupAttribute.TotalDevicesInGroup
        m_enumGroupIOType = GroupAttribute.GroupIOType
        InitializeGroup()
    End Sub
    Private Sub InitializeGroup()
        ' With a total of 3 this creates device numbers 0, 1 and 2, each keyed by its built ID.
        For i As Int16 = 0 To m_intGroupTotalDevices - 1
            m_objDevice = m_objDeviceFactory.CreateDevice(DeviceIDBuilder(m_intGroupID, i, m_enumGroupIOType).DeviceID, m_enumGroupIOType)
            m_listObjDevices.Add(m_objDevice.ID, m_objDevice)
        Next
    End Sub
    Friend Sub ConnectDevice(ByVal DeviceID As Integer, ByVal IONumber As Integer, Optional ByVal IOState As IO_STATE = IO_STATE.IO_Off)
        ' Setting IONumber updates connected status; the state then goes through DeviceState so
        ' the active list follows.
        m_listObjDevices.Item(DeviceID).IONumber = IONumber
        DeviceState(DeviceID) = IOState
        If Not m_intNumberOfConnectedDevices.Contains(DeviceID) Then
            m_intNumberOfConnectedDevices.Add(DeviceID)
        End If
    End Sub
    Friend Sub DisconnectDevice(ByVal DeviceID As Integer)
        ' -1 marks the device disconnected; its IO state and the active list are left unchanged.
        m_listObjDevices.Item(DeviceID).IONumber = -1
        If m_intNumberOfConnectedDevices.Contains(DeviceID) Then
            m_intNumberOfConnectedDevices.Remove(DeviceID)
        End If
    End Sub
    Friend Function ContainIO(ByVal IONumber As Short) As Boolean
        ' Reset so a failed search leaves IOAttribute returning an empty structure rather than the
        ' previous match.
        m_structIOAttribute = Nothing
        For Each objDevice As clsDevice In m_listObjDevices.Values
            If objDevice.IONumber = IONumber Then
                ' Only IONumber and DeviceID are filled; the other fields keep their defaults. The
                ' first match in ascending device ID order wins.
                m_structIOAttribute.IONumber = objDevice.IONumber
                m_structIOAttribute.DeviceID.DeviceID = objDevice.ID
                Return True
            End If
        Next
        Return False
    End Function
    Friend Function IOAttribute() As structIOAttribute
        Return m_structIOAttribute
    End Function
End Class
