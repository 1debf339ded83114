' Keeps a set of device groups indexed two ways, by numeric group ID and by string KeyName, in two
' sorted lists that share the same group objects. AddGroup, Remove and Clear update both lists,
' while lookups, counts and copies read whichever list matches their key. Enumeration works on a
' snapshot: GetEnumerator builds a fresh instance of this class from the current values, and that
' instance acts as its own enumerator through MoveNext, Current and Reset. Dispose passes the
' lists and the last group looked up for removal to DisposeObject.
Imports System.Security.Permissions
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports DalnoMex

Public Class cDevicesGroupsList
    Implements IEnumerable(Of cDeviceGroup)
    Implements IEnumerator(Of cDeviceGroup)

#Region "Constructor"
    Sub New()
    End Sub
    ''' <summary>
    ''' Each item goes through AddGroup, so duplicate IDs or names in the source are skipped rather
    ''' than raising errors.
    ''' </summary>
    Friend Sub New(SrcList As List(Of cDeviceGroup))
        For Each Item In SrcList
            AddGroup(Item)
        Next
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Counts the ID index. A group whose name was not added to the name index is still counted
    ''' here.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return m_objListDevicesGroupsByID.Count
        End Get
    End Property
    ''' <summary>
    ''' Short IDs widen to the Long key. An unknown ID throws KeyNotFoundException, as do the other
    ''' keyed lookups below.
    ''' </summary>
    Default Friend ReadOnly Property DeviceGroup(GroupID As Short) As cDeviceGroup
        Get
            Return m_objListDevicesGroupsByID.Item(GroupID)
        End Get
    End Property
    Default Friend ReadOnly Property DeviceGroup(GroupName As String) As cDeviceGroup
        Get
            Return m_objListDevicesGroupsByName.Item(GroupName)
        End Get
    End Property
    ''' <summary>
    ''' Returns the DeviceNumber of the entry at index 0 of the group's ConnectedDevices, so the
    ''' group needs at least one connected device.
    ''' </summary>
    Friend ReadOnly Property ConnectedDeviceNumber(GroupName As String) As Short
        Get
            Return m_objListDevicesGroupsByName.Item(GroupName).ConnectedDevices.Item(0).DeviceNumber
        End Get
    End Property
    Friend ReadOnly Property ConnectedDeviceNumber(GroupName As String, OrderNumber As Short) As Short
        Get
            Return m_objListDevicesGroupsByName.Item(GroupName).ConnectedDevices.Item(OrderNumber).DeviceNumber
        End Get
    End Property
    ''' <summary>
    ''' The Integer widens to a Long key, so this is a lookup by group ID, not by position in the
    ''' list.
    ''' </summary>
    Friend ReadOnly Property DeviceByIndex(Deviceindex As Integer) As cDeviceGroup
        Get
            Return m_objListDevicesGroupsByID.Item(Deviceindex)
        End Get
    End Property
    Public ReadOnly Property DevicesGroupIDs As List(Of Long)
        Get
            Return m_objListDevicesGroupsByID.Keys.ToList
        End Get
    End Property
    Public ReadOnly Property DevicesGroupNames As List(Of String)
        Get
            Return m_objListDevicesGroupsByName.Keys.ToList
        End Get
    End Property
    Friend ReadOnly Property DevicesGroup As List(Of cDeviceGroup)
        Get
            Return m_objListDevicesGroupsByID.Values.ToList
        End Get
    End Property
    ''' <summary>
    ''' Reads the group's GroupMaxDevices value rather than counting its ConnectedDevices.
    ''' </summary>
    Public ReadOnly Property TotalDevicesInGroup(GroupID As Short) As Integer
        Get
            Return m_objListDevicesGroupsByID.Item(GroupID).GroupMaxDevices
        End Get
    End Property
    Public ReadOnly Property TotalDevicesInGroup(GroupName As String) As Integer
        Get
            Return m_objListDevicesGroupsByName.Item(GroupName).GroupMaxDevices
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' An ID already present is not replaced, but the name is still checked and added on its own.
    ''' Adding group 7 named "A" and then group 8 also named "A" puts group 8 in the ID index only.
    ''' </summary>
    Friend Sub AddGroup(item As cDeviceGroup)
        If m_objListDevicesGroupsByID.Keys.Contains(item.GroupID) = False Then m_objListDevicesGroupsByID.Add(item.GroupID, item)
        ' Any exception from the name index, such as a null KeyName, is swallowed, which leaves
        ' the group reachable by ID only.
        Try
            If m_objListDevicesGroupsByName.Keys.Contains(item.KeyName) = False Then m_objListDevicesGroupsByName.Add(item.KeyName, item)
        Catch ex As Exception

        End Try
    End Sub
    Friend Sub AddRange(SrcList As List(Of cDeviceGroup))
        For Each Item In SrcList
            AddGroup(Item)
        Next
    End Sub
    Friend Sub AddRange(SrcList() As cDeviceGroup)
        For Each Item In SrcList
            AddGroup(Item)
        Next
    End Sub
    Friend Sub Clear()
        m_objListDevicesGroupsByID.Clear()
        m_objListDevicesGroupsByName.Clear()
    End Sub
    ''' <summary>
    ''' Keeps the groups but calls ClearAll on each one, visiting them by position in ascending ID
    ''' order.
    ''' </summary>
    Friend Sub ClearGroupsData()
        For i = 0 To m_objListDevicesGroupsByID.Count - 1
            m_objListDevicesGroupsByID.Values.Item(i).ClearAll()
        Next
    End Sub
    Public Function ContainsGroup(GroupID As Short) As Boolean
        Return m_objListDevicesGroupsByID.Keys.Contains(GroupID)
    End Function
    Public Function ContainsGroup(GroupName As String) As Boolean
        Return m_objListDevicesGroupsByName.Keys.Contains(GroupName)
    End Function
    Friend Function ContainsGroup(Group As cDeviceGroup) As Boolean
        Return m_objListDevicesGroupsByName.Keys.Contains(Group.KeyName)
    End Function
    ''' <summary>
    ''' Removes the group from the name index first. Only the result of the ID removal is returned.
    ''' </summary>
    Friend Function Remove(Group As cDeviceGroup) As Boolean
        m_objListDevicesGroupsByName.Remove(Group.KeyName)
        Return m_objListDevicesGroupsByID.Remove(Group.GroupID)
    End Function
    Public Function Remove(GroupID As Short) As Boolean
        ' Item throws for an unknown ID, so Remove by ID or name never returns False for a missing
        ' key. It throws instead.
        m_objDeviceGroup = m_objListDevicesGroupsByID.Item(GroupID)
        Return Remove(m_objDeviceGroup)
    End Function
    Public Function Remove(GroupName As String) As Boolean
        m_objDeviceGroup = m_objListDevicesGroupsByName.Item(GroupName)
        Return Remove(m_objDeviceGroup)
    End Function

    Friend Function CopyTo(ByRef TargetArray() As cDeviceGroup) As Boolean
        Try
            ' A null or too-short array raises an exception, and the method reports it as False.
            ' Groups are copied in ascending ID order starting at index 0.
            Array.Clear(TargetArray, 0, TargetArray.Length)
            m_objListDevicesGroupsByID.Values.CopyTo(TargetArray, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Friend Function CopyTo(ByRef TargetList As List(Of cDeviceGroup)) As Boolean
        Try
            ' ByRef lets a Nothing list be replaced with a new one that the caller receives. Any
            ' existing contents are discarded.
            If TargetList Is Nothing Then
                TargetList = New List(Of cDeviceGroup)
            End If
            TargetList.Clear()
            TargetList.AddRange(m_objListDevicesGroupsByID.Values)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Friend Function GetEnumerator() As IEnumerator(Of cDeviceGroup) Implements IEnumerable(Of cDeviceGroup).GetEnumerator
        ' The snapshot is a new instance rebuilt through AddGroup, so adding or removing groups
        ' here during a For Each does not affect the enumeration in progress.
        Return New cDevicesGroupsList(m_objListDevicesGroupsByID.Values.OfType(Of cDeviceGroup).ToList)
    End Function
    Public Overloads Function GetEnumerator1() As IEnumerator
        Return Me.GetEnumerator()
    End Function

    Private Function System_Collections_IEnumerable_GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator1()
    End Function

    Friend ReadOnly Property Current() As cDeviceGroup Implements IEnumerator(Of cDeviceGroup).Current
        Get
            ' Returns Nothing before the first MoveNext and after Reset.
            If (m_objListDevicesGroupsByID Is Nothing) OrElse (IsNothing(m_objListDevicesGroupsByID) = True) Then
                Throw New InvalidOperationException
            Else
                Return _current
            End If
        End Get
    End Property

    Private ReadOnly Property System_Collections_IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' m_index walks the ID index by position. With groups 5 and 2, the calls return group 2,
        ' then group 5, and then False once m_index reaches 2.
        If m_index = m_objListDevicesGroupsByID.Count Then
            Return False
        End If
        ' If you want the enumerator to be readonly do this or make you own private TheInnerList 
        ' as a read only collection. If not return the value direct of the collection so the user can 
        '  screw with it.
        _current = m_objListDevicesGroupsByID.Values.Item(m_index)

        m_index += 1
        Return True
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        m_index = 0
        _current = Nothing
    End Sub
    ''' <summary>
    ''' Builds a SortedList from any sequence. Add throws ArgumentException on a repeated key, so
    ''' keySelector must give unique, non-null keys.
    ''' </summary>
    Public Shared Function ToSortedList(Of TSource, TKey, TValue) _
   (source As IEnumerable(Of TSource), keySelector As Func(Of TSource, TKey), valueSelector As Func(Of TSource, TValue)) _
       As SortedList(Of TKey, TValue)

        Dim dictionary As New SortedList(Of TKey, TValue)

        Using enum1 As System.Collections.Generic.IEnumerator(Of TSource) = source.GetEnumerator()
            While enum1.MoveNext
                Dim CurrentT = enum1.Current
                dictionary.Add(keySelector(CurrentT), valueSelector(CurrentT))
            End While
        End Using
        Return dictionary
    End Function
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' The disposedValue guard makes a second Dispose call do nothing.
        If Not disposedValue Then
            If disposing Then
                DisposeObject(m_objListDevicesGroupsByID)
                DisposeObject(m_objListDevicesGroupsByName)
                DisposeObject(m_objDeviceGroup)
            End If
        End If
        disposedValue = True
    End Sub
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Privates"
    ''' <summary>
    ''' Both lists refer to the same cDeviceGroup objects. The ID list's order defines enumeration,
    ''' copy and ClearGroupsData order.
    ''' </summary>
    Private m_objListDevicesGroupsByID As New SortedList(Of Long, cDeviceGroup) : Private m_objListDevicesGroupsByName As New SortedList(Of String, cDeviceGroup)
    ''' <summary>
    ''' Holds the last group found by Remove(GroupID) or Remove(GroupName), and is disposed with the
    ''' lists.
    ''' </summary>
    Private m_objDeviceGroup As cDeviceGroup

#End Region
    Private _current As cDeviceGroup
    ''' <summary>
    ''' Short index, reset to 0 by Reset.
    ''' </summary>
    Private m_index As Short = 0
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

#End Region
End Class
