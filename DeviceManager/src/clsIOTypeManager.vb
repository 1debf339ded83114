' Base for the per-IO-type managers: keeps device groups keyed by group ID and routes each
' device-level call to the group named by the parsed device ID. Groups come from attribute
' structures given to the constructor or AddGroup. Connecting a device to an IO first releases
' whichever device the search finds already holding that IO.
Imports DalnoMex

Public Class clsIOTypeManager

    Protected m_listObjGroups As SortedList(Of Byte, clsDeviceGroup)
    ''' <summary>
    ''' Scratch input for the parameterless AddGroup: callers store the attribute here first, then
    ''' call it.
    ''' </summary>
    Protected m_objGroupInfo As structDeviceGroupAttribute
    Private m_objGroupIDsTranslator As Func(Of Byte, String)
    Protected m_intTotalIOs As Integer

    ''' <summary>
    ''' Assign before adding groups, because each new group invokes it in its constructor to get its
    ''' name.
    ''' </summary>
    Friend WriteOnly Property DevicesGroupIDsTranslator As Func(Of Byte, String)
        Set(value As Func(Of Byte, String))
            m_objGroupIDsTranslator = value
        End Set
    End Property
    Friend ReadOnly Property DevicesGroupIDs() As Byte()
        Get
            ' Group IDs in ascending order, as the SortedList keeps them.
            Return m_listObjGroups.Keys.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Counts every device in every group, connected or not.
    ''' </summary>
    Protected ReadOnly Property TotalNumberOFIOs() As Integer
        Get
            Dim i As Integer
            For Each Group As clsDeviceGroup In m_listObjGroups.Values
                i += Group.Count
            Next
            Return i
        End Get
    End Property
    ''' <summary>
    ''' False when the group is absent, when the group has zero devices, or when the
    ''' device is not connected.
    ''' </summary>
    Friend ReadOnly Property DeviceExist(ByVal GroupID As Byte, ByVal DeviceNumber As Short) As Boolean
        Get
            If Not m_listObjGroups.ContainsKey(GroupID) Then
                Return False
            ElseIf m_listObjGroups(GroupID).Count = 0 Then
                Return False
            Else
                Return m_listObjGroups(GroupID).DeviceExist(DeviceNumber)
            End If
        End Get
    End Property
    Public Sub New()
        Initialize()
    End Sub
    Public Sub New(ByVal DevicesGroups() As structDeviceGroupAttribute)
        Initialize(DevicesGroups)
    End Sub
    Private Sub Initialize(Optional ByVal DevicesGroups() As structDeviceGroupAttribute = Nothing)

        m_listObjGroups = New SortedList(Of Byte, clsDeviceGroup)
        If DevicesGroups Is Nothing Then Exit Sub
        For Each item As structDeviceGroupAttribute In DevicesGroups
            m_objGroupInfo = item
            AddGroup()
        Next
    End Sub
    Protected Sub AddGroup()
        ' A repeated group ID or a group with zero devices is skipped silently rather than
        ' replacing or adding anything.
        If m_listObjGroups.ContainsKey(m_objGroupInfo.GroupID) Then Exit Sub
        If m_objGroupInfo.TotalDevicesInGroup = 0 Then Exit Sub
        m_listObjGroups.Add(m_objGroupInfo.GroupID, New clsDeviceGroup(m_objGroupInfo, m_objGroupIDsTranslator))
    End Sub
    Friend Sub AddGroup(ByVal GroupInfo As structDeviceGroupAttribute)
        m_objGroupInfo = GroupInfo
        AddGroup()
    End Sub
    Friend Sub ConnectDeviceToIO(ByVal DeviceID As Integer, ByVal IONumber As Int16)
        ' Release the IO first; for example, if device A holds IO 7 and device B is connected to
        ' 7, A is disconnected before B takes it.
        DisconnectIOFromDevice(IONumber)
        ' The group is looked up by the group ID parsed from the device ID; a missing group throws
        ' KeyNotFoundException.
        m_listObjGroups(DeviceIDParser(DeviceID).GroupID).ConnectDevice(DeviceID, IONumber)
    End Sub
    Friend Sub DisconnectDeviceFromIO(ByVal DeviceID As Integer)
        m_listObjGroups(DeviceIDParser(DeviceID).GroupID).DisconnectDevice(DeviceID)
    End Sub
    Friend Sub DisconnectIOFromDevice(ByVal IONumber As Int16)
        Dim strctIOAttribute As structIOAttribute = GetIOAttributeByIONumber(IONumber)
        ' Only a positive device ID leads to a disconnect, so a search that found no holder does
        ' nothing.
        If strctIOAttribute.DeviceID.DeviceID > 0 Then
            DisconnectDeviceFromIO(strctIOAttribute.DeviceID.DeviceID)
        End If
    End Sub
    Friend Function GroupExist(ByVal GroupID As Byte) As Boolean
        If Not m_listObjGroups.ContainsKey(GroupID) Then
            Return False
        Else
            Return m_listObjGroups.Item(GroupID).GroupExist()
        End If
    End Function
    Friend Function GetDeviceIONumber(ByVal DeviceID As Integer) As Integer
        ' Returns 0 when the group is absent or has no connected devices, before the indexers are
        ' reached.
        If Not GroupExist(DeviceIDParser(DeviceID).GroupID) Then Return 0
        Return m_listObjGroups.Item(DeviceIDParser(DeviceID).GroupID).Device(DeviceID).IONumber
    End Function
    Friend Function GetIOAttributeByIONumber(ByVal IONumber As Int16) As structIOAttribute
        Dim objDeviceGroup As clsDeviceGroup
        For Each objDeviceGroup In m_listObjGroups.Values
            If objDeviceGroup.ContainIO(IONumber) Then
                Return objDeviceGroup.IOAttribute
            End If

        Next
        ' No group holds the IO, so the default structure is returned.
        Return Nothing
    End Function
    Friend Function DeviceMap() As List(Of structIOAttribute)
        Dim lstStrctDevAttr As New List(Of structIOAttribute)
        For Each objDeviceGroup As clsDeviceGroup In m_listObjGroups.Values
            lstStrctDevAttr.AddRange((objDeviceGroup.DeviceMap.ToArray))
        Next
        Return lstStrctDevAttr
    End Function
    Friend Sub IOMap(ByRef TheMap As SortedList(Of Integer, structIOAttribute))
        For Each objDeviceGroup As clsDeviceGroup In m_listObjGroups.Values
            objDeviceGroup.IOMap(TheMap)
        Next
    End Sub
    Friend Sub UpdateDevicesMap()

    End Sub

End Class
