''' <summary>
''' Tracks which channels of one I/O type are assigned to which device group and device number, and
''' keeps each group's pool of free numbers in step with those assignments. Assigning moves a
''' channel from the unassigned map into the row list and moves its number from the group's
''' available list into the group's selected set; unassigning reverses both moves.
''' AssignChannelAndGetNextDeviceNumber and ReplaceChannelDeviceNumber return either a device number
''' or a negative ValidationError code through the same Short. Edits can be undone: CloneData takes
''' a snapshot, then the caller sets IsRollbackDevices or IsAfterSave and calls UpdateData to
''' restore from that snapshot or to refresh it.
''' </summary>
Public Class clsDeviceTablesUIHelper
    ''' <summary>
    ''' One assigned channel. SelectedDeviceNumber is the number shown to the user, and DeviceID
    ''' keeps that number minus one.
    ''' </summary>
    Private Class RowStruct
        Public ChannelNumber As Short
        Public SelectedDeviceNumber As Short
        Public DeviceID As DeviceID
        Public KeyName As String
        Public RowNumber As Integer

        ''' <summary>
        ''' SelectedDeviceNumber must already be set, because DeviceNumber is derived from it. For
        ''' example, a selected number of 3 gives DeviceNumber 2. CByte throws OverflowException for
        ''' a GroupID outside 0 to 255.
        ''' </summary>
        Public Sub SetDeviceID(GroupID As Short, IOType As DeviceIOType)
            Me.DeviceID.GroupID = CByte(GroupID)
            Me.DeviceID.IOType = IOType
            Me.DeviceID.DeviceNumber = CShort(SelectedDeviceNumber - 1)
        End Sub
    End Class
    'ERROR CONSTS
    Private Enum ValidationError
        NO_ERROR = -1
        NO_FREE_NUMBER_AVAILABLE = -2
        MAX_NUMBER_OF_GROUP_VIOLATION = -3
        SELECTED_NUMBER_ALREADY_OCCUPIED = -4
    End Enum

    ''' <summary>
    ''' Scratch row shared by several methods. It is overwritten on each call and holds no state
    ''' between calls.
    ''' </summary>
    Private m_objRowData As RowStruct
    ''' <summary>
    ''' Maps each assigned channel to its row. Keys are kept sorted, so Channel(Index) walks the
    ''' channels in ascending order.
    ''' </summary>
    Private m_listStructRow As New SortedList(Of Short, RowStruct)
    Private m_listStructRowClone As New SortedList(Of Short, RowStruct)
    Private m_listGroupsData As Dictionary(Of String, GroupDataForDisplay)
    Private m_listGroupsDataClone As New Dictionary(Of String, GroupDataForDisplay)
    Public Property AllGroupsName As List(Of String)
    ''' <summary>
    ''' Maps each group key to the device numbers currently in use in that group. A group gets an
    ''' entry the first time one of its numbers is assigned.
    ''' </summary>
    Public m_listIntNumbersSelected As New SortedList(Of String, SortedSet(Of Short))
    Public m_listIntNumbersSelectedClone As New SortedList(Of String, SortedSet(Of Short))
    Private m_enumIOType As DeviceIOType
    ''' <summary>
    ''' Maps each channel that has no device to the row number it occupies in the table.
    ''' </summary>
    Private m_listIntUnAssignChannels As New SortedList(Of Short, Short)
    Private m_listIntUnAssignChannelsClone As New SortedList(Of Short, Short)
    ''' <summary>
    ''' Holds channels that were assigned with FromConfig and later unassigned.
    ''' SelectedDeviceIDByChannel reports NONE_DEVICE_ID for them.
    ''' </summary>
    Private m_listIntFreedChannels As New SortedSet(Of Short)
    Private m_listIntFreedChannelsClone As New SortedSet(Of Short)
    ''' <summary>
    ''' Holds channels assigned with FromConfig. No snapshot or rollback touches this set.
    ''' </summary>
    Private m_listIntOriginalAssignChannels As New SortedSet(Of Short)
    Private NONE_DEVICE_ID As Integer
    Private m_boolIsRollbackDevices As Boolean
    Private m_boolIsAfterSave As Boolean
    ''' <summary>
    ''' Once set, CloneData stops re-snapshotting the selected numbers and the rows.
    ''' </summary>
    Private m_boolIsCloned As Boolean

    ''' <summary>
    ''' The constructor starts with every channel in the range unassigned. The caller then marks
    ''' existing assignments through AssignChannel.
    ''' </summary>
    Public Sub New(GroupsData As Dictionary(Of String, GroupDataForDisplay), IOType As DeviceIOType,
                          NoneDeviceID As Integer, FirstExistChannel As Integer, LastExistChannel As Integer)
        CopyGroupDataForDisplay(GroupsData)
        Me.m_enumIOType = IOType
        AllGroupsName = m_listGroupsData.Values.OrderBy(Function(x) x.GroupID).Select(Function(x) x.GroupKeyName).ToList
        ' Each channel's starting row is its offset in the range. For example, First=3 and Last=5
        ' give {3:0, 4:1, 5:2}. If First exceeds Last, no channels are added.
        Dim intUnAssign As Object = 0
        For i As Integer = FirstExistChannel To LastExistChannel
            m_listIntUnAssignChannels.Add(CShort(i), CShort(intUnAssign))
            intUnAssign += 1
        Next

        NONE_DEVICE_ID = NoneDeviceID
    End Sub
    ''' <summary>
    ''' Copies each group's available-number list into a new list, so edits here never change the
    ''' caller's GroupsData.
    ''' </summary>
    Private Sub CopyGroupDataForDisplay(GroupsData As Dictionary(Of String, GroupDataForDisplay))

        m_listGroupsData = New Dictionary(Of String, GroupDataForDisplay)

        For Each item In GroupsData
            Dim objData As New GroupDataForDisplay
            objData.GroupAvialableNumbersForConnect.AddRange(item.Value.GroupAvialableNumbersForConnect)
            objData.GroupID = item.Value.GroupID
            objData.GroupKeyName = item.Value.GroupKeyName
            objData.GroupMaxDevices = item.Value.GroupMaxDevices
            m_listGroupsData.Add(item.Key, objData)
        Next
    End Sub

    ''' <summary>
    ''' Records a channel in the given group with the given device number. The group key must exist
    ''' in the group data, or a KeyNotFoundException is raised.
    ''' </summary>
    Public Sub AssignChannel(Channel As Integer, GroupName As String,
                         DeviceNumber As Short,
                         RowNumber As Short, Optional FromConfig As Boolean = False)

        m_objRowData = New RowStruct
        If m_listIntNumbersSelected.ContainsKey(GroupName) Then
            m_listIntNumbersSelected(GroupName).Add(DeviceNumber)
        Else
            m_listIntNumbersSelected.Add(GroupName, New SortedSet(Of Short)({DeviceNumber}))
        End If

        ' If the number is not in the free list, Remove simply returns False and nothing else
        ' happens.
        m_listGroupsData(GroupName).GroupAvialableNumbersForConnect.Remove(DeviceNumber)

        m_objRowData.KeyName = GroupName
        m_objRowData.ChannelNumber = CShort(Channel)
        m_objRowData.RowNumber = RowNumber
        m_objRowData.SelectedDeviceNumber = DeviceNumber
        m_objRowData.SetDeviceID(m_listGroupsData(GroupName).GroupID, m_enumIOType)
        ' SortedList.Add throws if the channel is already assigned, so callers unassign it first.
        m_listStructRow.Add(CShort(Channel), m_objRowData)
        m_listIntUnAssignChannels.Remove(CShort(Channel))
        ' Only assignments loaded from configuration are remembered, so unassigning them later can
        ' report NONE_DEVICE_ID.
        If FromConfig = True Then
            m_listIntOriginalAssignChannels.Add(CShort(Channel))
        End If
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing when the channel has no row.
    ''' </summary>
    Public Function UnAssignChannel(Channel As Integer) As Boolean
        If m_listStructRow.ContainsKey(CShort(Channel)) Then
            Dim strKeyName = m_listStructRow(CShort(Channel)).KeyName
            ' The stored zero-based number is converted back to the shown number. For example, a
            ' DeviceNumber of 2 returns number 3 to the pool.
            Dim intDeviceNumberAllocation = m_listStructRow(CShort(Channel)).DeviceID.DeviceNumber + 1

            m_listGroupsData(strKeyName).GroupAvialableNumbersForConnect.Add(intDeviceNumberAllocation)
            ' Re-sorting keeps the free list ascending, so GetGroupNextAvailableDeviceNumber hands
            ' out the lowest freed number.
            m_listGroupsData(strKeyName).GroupAvialableNumbersForConnect.Sort()
            m_listIntNumbersSelected(strKeyName).Remove(CShort(intDeviceNumberAllocation))
            ' The channel goes back to the unassigned map under the row number it had while
            ' assigned.
            m_listIntUnAssignChannels.Add(CShort(Channel), CShort(m_listStructRow(CShort(Channel)).RowNumber))

            If m_listIntOriginalAssignChannels.Contains(CShort(Channel)) Then
                m_listIntFreedChannels.Add(CShort(Channel))
            End If

            m_listStructRow.Remove(CShort(Channel))
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Puts the channel into GroupKeyName's group with that group's first free number, and returns
    ''' that number or a ValidationError code. Example: group A has free {2,5} and channel 7 holds
    ''' number 3 in group B. Channel 7 is released, B gets 3 back, then 7 takes 2 from A, A is left
    ''' with {5}, and the result is 2.
    ''' </summary>
    Public Function AssignChannelAndGetNextDeviceNumber(RequestedChannel As Short, GroupKeyName As String, RowNumber As Integer) As Short

        Dim strExistDevice As String
        If m_listStructRow.ContainsKey(RequestedChannel) Then
            strExistDevice = m_listStructRow(RequestedChannel).KeyName
        Else
            strExistDevice = GroupKeyName
        End If

        ' When the channel belongs to another group, the target becomes the group whose
        ' GroupKeyName matches. If no group matches, the result is "".
        If strExistDevice <> GroupKeyName Then
            strExistDevice = GetGroupKeyNameByGroupDisplayName(GroupKeyName)
        End If

        ' A full group is refused unless the channel already belongs to it, which the same-group
        ' test below answers with NO_ERROR.
        If m_listGroupsData(strExistDevice).GroupAvialableNumbersForConnect.Count = 0 AndAlso Not (ChannelInuse(RequestedChannel) AndAlso m_listStructRow(RequestedChannel).KeyName = GroupKeyName) Then
            Return ValidationError.NO_FREE_NUMBER_AVAILABLE
        End If

        If ChannelInuse(RequestedChannel) Then
            m_objRowData = m_listStructRow(RequestedChannel)
            ' The channel is already in the requested group, so nothing changes.
            If m_objRowData.KeyName = GroupKeyName Then Return ValidationError.NO_ERROR
            ' The old group's number is freed before the new one is taken.
            UnAssignChannel(RequestedChannel)
        End If

        ' Taking the first entry is only reached once the empty-group check above has passed.
        Dim intDeviceNumber = GetGroupNextAvailableDeviceNumber(strExistDevice)
        AssignChannel(RequestedChannel, strExistDevice, CShort(intDeviceNumber), CShort(RowNumber))

        Return CShort(intDeviceNumber)
    End Function

    Public Sub CloneData()
        Dim listTmp As SortedSet(Of Short)

        ' Repeated calls keep the first snapshot until UpdateDevicesDataAfterSave replaces it; the
        ' selected numbers and rows are kept even when they were empty, the other collections are
        ' snapshotted again while their clone is empty.
        If Not m_boolIsCloned Then
            'clone lists object
            For Each item In m_listIntNumbersSelected
                listTmp = New SortedSet(Of Short)(item.Value)
                m_listIntNumbersSelectedClone.Add(item.Key, listTmp)
            Next

            'clone GroupData object
            For Each item In m_listStructRow
                m_listStructRowClone.Add(item.Key, CreateNewRowStruct(item.Value))
            Next
            m_boolIsCloned = True
        End If

        ' The freed channels, unassigned map and group data are each re-copied only while their
        ' clone is empty.
        If m_listIntFreedChannelsClone.Count = 0 Then
            'clone list of numbers that be released
            For Each item In m_listIntFreedChannels
                m_listIntFreedChannelsClone.Add(item)
            Next
        End If
        If m_listIntUnAssignChannelsClone.Count = 0 Then
            For Each item In m_listIntUnAssignChannels
                m_listIntUnAssignChannelsClone.Add(item.Key, item.Value)
            Next
        End If

        If m_listGroupsDataClone.Count = 0 Then
            'clone List of GroupKeys Object
            For Each item In m_listGroupsData
                Dim objData As New GroupDataForDisplay
                objData.GroupID = item.Value.GroupID
                objData.GroupKeyName = item.Value.GroupKeyName
                objData.GroupMaxDevices = item.Value.GroupMaxDevices
                objData.GroupAvialableNumbersForConnect = New List(Of Short)(item.Value.GroupAvialableNumbersForConnect.ToArray)
                m_listGroupsDataClone.Add(item.Key, objData)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Rollback runs before the save refresh. When both flags are set, the new snapshot is taken
    ''' from the restored state.
    ''' </summary>
    Public Sub UpdateData()
        If IsRollbackDevices Then
            RollbackDevicesData()
        End If
        If IsAfterSave Then
            UpdateDevicesDataAfterSave()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds every live collection from fresh copies of the snapshot. The snapshot itself stays
    ''' intact, so a later rollback can return to it again.
    ''' </summary>
    Private Sub RollbackDevicesData()
        Dim sortTmp As SortedSet(Of Short)
        m_listIntNumbersSelected.Clear()
        For Each item As KeyValuePair(Of String, SortedSet(Of Short)) In m_listIntNumbersSelectedClone
            sortTmp = New SortedSet(Of Short)(item.Value)
            m_listIntNumbersSelected.Add(item.Key, sortTmp)
        Next

        m_listStructRow.Clear()
        For Each item As KeyValuePair(Of Short, RowStruct) In m_listStructRowClone
            m_listStructRow.Add(item.Key, CreateNewRowStruct(item.Value))
        Next

        m_listIntUnAssignChannels.Clear()
        For Each item As KeyValuePair(Of Short, Short) In m_listIntUnAssignChannelsClone
            m_listIntUnAssignChannels.Add(item.Key, item.Value)
        Next

        m_listIntFreedChannels.Clear()
        For Each item In m_listIntFreedChannelsClone
            m_listIntFreedChannels.Add(item)
        Next

        m_listGroupsData.Clear()
        For Each item In m_listGroupsDataClone
            Dim objData As New GroupDataForDisplay
            objData.GroupID = item.Value.GroupID
            objData.GroupKeyName = item.Value.GroupKeyName
            objData.GroupMaxDevices = item.Value.GroupMaxDevices
            objData.GroupAvialableNumbersForConnect = New List(Of Short)(item.Value.GroupAvialableNumbersForConnect.ToArray)
            m_listGroupsData.Add(item.Key, objData)
        Next

        IsRollbackDevices = False
    End Sub
    ''' <summary>
    ''' Builds a separate RowStruct with the same field values, so reassigning fields on a live row
    ''' leaves the snapshot row's fields unchanged.
    ''' </summary>
    Private Function CreateNewRowStruct(sourceRowStruct As RowStruct) As RowStruct
        Dim streReturn As New RowStruct
        streReturn.ChannelNumber = sourceRowStruct.ChannelNumber
        streReturn.DeviceID = sourceRowStruct.DeviceID
        streReturn.KeyName = sourceRowStruct.KeyName
        streReturn.RowNumber = sourceRowStruct.RowNumber
        streReturn.SelectedDeviceNumber = sourceRowStruct.SelectedDeviceNumber

        Return streReturn
    End Function

    ''' <summary>
    ''' Replaces the snapshot with the current state. Setting m_boolIsCloned stops a later CloneData
    ''' from overwriting the selected numbers and rows.
    ''' </summary>
    Private Sub UpdateDevicesDataAfterSave()
        Dim sortTmp As SortedSet(Of Short)
        m_listIntNumbersSelectedClone.Clear()
        For Each item As KeyValuePair(Of String, SortedSet(Of Short)) In m_listIntNumbersSelected
            sortTmp = New SortedSet(Of Short)(item.Value)
            Me.m_listIntNumbersSelectedClone.Add(item.Key, sortTmp)
        Next

        m_listStructRowClone.Clear()
        For Each item As KeyValuePair(Of Short, RowStruct) In m_listStructRow
            m_listStructRowClone.Add(item.Key, CreateNewRowStruct(item.Value))
        Next
        m_boolIsCloned = True

        m_listIntUnAssignChannelsClone.Clear()
        For Each item As KeyValuePair(Of Short, Short) In m_listIntUnAssignChannels
            m_listIntUnAssignChannelsClone.Add(item.Key, item.Value)
        Next

        m_listIntFreedChannelsClone.Clear()
        For Each item In m_listIntFreedChannels
            m_listIntFreedChannelsClone.Add(item)
        Next

        m_listGroupsDataClone.Clear()
        For Each item In m_listGroupsData
            Dim objData As New GroupDataForDisplay
            objData.GroupID = item.Value.GroupID
            objData.GroupKeyName = item.Value.GroupKeyName
            objData.GroupMaxDevices = item.Value.GroupMaxDevices
            objData.GroupAvialableNumbersForConnect = New List(Of Short)(item.Value.GroupAvialableNumbersForConnect.ToArray)
            m_listGroupsDataClone.Add(item.Key, objData)
        Next

        IsAfterSave = False
    End Sub

    ''' <summary>
    ''' Changes the number of an assigned channel within its own group. It returns NO_ERROR (-1) or
    ''' a negative error code. The channel must have a row, and NewDeviceNumber must convert to
    ''' Short, or an exception is raised.
    ''' </summary>
    Public Function ReplaceChannelDeviceNumber(Channel As Short, NewDeviceNumber As String) As Short
        m_objRowData = m_listStructRow(Channel)

        'VALIDATE this new value of DeviceNumber is free for connect in this group
        If m_listGroupsData(m_objRowData.KeyName).GroupAvialableNumbersForConnect.Contains(CType(NewDeviceNumber, Short)) = False Then
            Return ValidationError.SELECTED_NUMBER_ALREADY_OCCUPIED
        End If
        'VALIDATE this new value of DeviceNumber is available in this name group (key)
        If DeviceNumberOfGroupIsAvailable(m_objRowData.KeyName, CType(NewDeviceNumber, Short)) = False Then
            Return ValidationError.SELECTED_NUMBER_ALREADY_OCCUPIED
        End If

        'VALIDATE this new value of DeviceNumber is max until number of devices (max_number_of_device) of the group
        If m_listGroupsData(m_objRowData.KeyName).GroupMaxDevices < CDbl(NewDeviceNumber) Then
            Return ValidationError.MAX_NUMBER_OF_GROUP_VIOLATION
        End If
        m_listStructRow.Remove(Channel)

        'add the new number to display
        m_listIntNumbersSelected(m_objRowData.KeyName).Add(CType(NewDeviceNumber, Short))

        'reove the previous number to display (for get back/free in future usage)
        m_listIntNumbersSelected(m_objRowData.KeyName).Remove(m_objRowData.SelectedDeviceNumber)

        'remove the current number and ADD the old number from this group
        m_listGroupsData(m_objRowData.KeyName).GroupAvialableNumbersForConnect.Remove(CType(NewDeviceNumber, Short))
        ' Example: the row holds 2, the free list is {3,6}, and the new number is "6". The free
        ' list becomes {2,3} after the sort, and the selected set swaps 2 for 6.
        m_listGroupsData(m_objRowData.KeyName).GroupAvialableNumbersForConnect.Add(m_objRowData.SelectedDeviceNumber)
        m_listGroupsData(m_objRowData.KeyName).GroupAvialableNumbersForConnect.Sort()

        m_objRowData.SelectedDeviceNumber = CType(NewDeviceNumber, Short)
        ' The group and I/O type are kept, and only DeviceNumber is recomputed, to the new number
        ' minus one.
        m_objRowData.SetDeviceID(m_objRowData.DeviceID.GroupID, m_objRowData.DeviceID.IOType)

        'run again accprding the new intSelectedDeviceNumber
        m_listStructRow.Add(Channel, m_objRowData)
        Return ValidationError.NO_ERROR
    End Function


    ''' <summary>
    ''' Returns the first free number and throws if the group has none. Because the list is
    ''' re-sorted each time a number is added back, it is the lowest once that has happened.
    ''' </summary>
    Public Function GetGroupNextAvailableDeviceNumber(GroupName As String) As Short
        Return m_listGroupsData(GroupName).GroupAvialableNumbersForConnect.Item(0)
    End Function

    Public Function ChannelInuse(Channel As Short) As Boolean
        Return m_listStructRow.Keys.Contains(Channel)
    End Function
    Public Function SelectedDeviceNumberByChannel(Channel As Short) As Short
        Return m_listStructRow.Item(Channel).SelectedDeviceNumber
    End Function

    ''' <summary>
    ''' Assigned channels answer from their row's DeviceID. Freed configured channels answer
    ''' NONE_DEVICE_ID. Any other channel reaches the end of the function, which returns Integer's
    ''' default of 0.
    ''' </summary>
    Public Function SelectedDeviceIDByChannel(Channel As Short) As Integer
        If m_listStructRow.ContainsKey(Channel) Then
            Return m_listStructRow.Item(Channel).DeviceID.v
        ElseIf m_listIntFreedChannels.Contains(Channel) Then
            Return Me.NONE_DEVICE_ID
        End If
    End Function

    Public Function SelectedRelayNCValueByChannel(Channel As Short) As Byte

    End Function

    Public Function NumberOfConnectedChannels() As Short
        Return CShort(m_listStructRow.Count)
    End Function
    Public Function ConnectedChannels() As SortedSet(Of Short)
        Return New SortedSet(Of Short)(m_listStructRow.Keys)
    End Function

    ''' <summary>
    ''' Index is a position in ascending channel order, from 0 up to NumberOfConnectedChannels minus
    ''' one.
    ''' </summary>
    Public Function Channel(Index As Short) As Short
        Return m_listStructRow.Keys(Index)
    End Function

    Public Function ChannelRowNumber(Channel As Short) As Short
        Return CShort(m_listStructRow.Item(Channel).RowNumber)
    End Function

    ''' <summary>
    ''' A group with no selected-number entry yet has no number in use, so any number counts as
    ''' available.
    ''' </summary>
    Public Function DeviceNumberOfGroupIsAvailable(GroupName As String, DeviceNumber As Short) As Boolean
        If m_listIntNumbersSelected.ContainsKey(GroupName) = False Then
            Return True 'No need to check
        ElseIf m_listIntNumbersSelected(GroupName).Contains(DeviceNumber) Then
            Return False
        Else : Return True
        End If

    End Function

    ''' <summary>
    ''' Searches by the GroupKeyName stored in each group's data, not by dictionary key. Returns ""
    ''' when nothing matches.
    ''' </summary>
    Private Function GetGroupKeyNameByGroupDisplayName(GroupKeyName As String) As String
        Dim groupFind = m_listGroupsData.Values.FirstOrDefault(Function(x) x.GroupKeyName = GroupKeyName)
        If IsNothing(groupFind) Then Return ""

        Return groupFind.GroupKeyName
    End Function

    ''' <summary>
    ''' Returns a new set, so the caller can change it without touching the unassigned map.
    ''' </summary>
    Public Function GetUnAssignChannels() As SortedSet(Of Short)
        Return New SortedSet(Of Short)(m_listIntUnAssignChannels.Keys)
    End Function

    ''' <summary>
    ''' The channel must be unassigned, or a KeyNotFoundException is raised.
    ''' </summary>
    Public Function GetUnAssignChannelRowNumber(channel As Short) As Short
        Return m_listIntUnAssignChannels(channel)
    End Function

    ''' <summary>
    ''' A request flag read by UpdateData. RollbackDevicesData clears it after restoring.
    ''' </summary>
    Public Property IsRollbackDevices As Boolean
        Set(value As Boolean)
            m_boolIsRollbackDevices = value
        End Set
        Get
            Return m_boolIsRollbackDevices
        End Get
    End Property

    ''' <summary>
    ''' A request flag read by UpdateData. UpdateDevicesDataAfterSave clears it after refreshing the
    ''' snapshot.
    ''' </summary>
    Public Property IsAfterSave As Boolean
        Set(value As Boolean)
            m_boolIsAfterSave = value
        End Set
        Get
            Return m_boolIsAfterSave
        End Get
    End Property
End Class
