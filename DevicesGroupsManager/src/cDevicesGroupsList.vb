' Keeps device groups in two sorted maps, one keyed by group ID and one by KeyName, so groups can
' be looked up, counted, removed or copied out in ascending ID order. Every addition goes through
' AddGroup, which fills both maps, and Remove drops a group from both. Enumeration builds a fresh
' instance from the ID-ordered values, and that instance acts as its own enumerator with its own
' index and current group. Dispose hands both maps and the last group fetched by Remove to the
' shared DisposeObject helper.
Imports System.Collections
Imports System.Collections.Generic
Imports DevicesGroupsManager.Utilities

Public Class cDevicesGroupsList
	Implements IEnumerable(Of cDeviceGroup)
	Implements IEnumerator(Of cDeviceGroup)

	''' <summary>
	''' Primary store. Count, DeviceByIndex, the copy methods and enumeration all follow this map's
	''' ascending group ID order.
	''' </summary>
	Private m_objListDevicesGroupsByID As New SortedList(Of Int64, cDeviceGroup)
	''' <summary>
	''' The same groups keyed by KeyName. Name lookups, ContainsGroup and ConnectedDeviceNumber read
	''' this map.
	''' </summary>
	Private m_objListDevicesGroupsByName As New SortedList(Of String, cDeviceGroup)
	''' <summary>
	''' Holds the group last found by Remove(ID) or Remove(name) until the next such call or
	''' Dispose.
	''' </summary>
	Private m_objDeviceGroup As cDeviceGroup

	Public Sub New()
	End Sub
	Friend Sub New(ByVal SrcList As List(Of cDeviceGroup))
		For Each item As cDeviceGroup In SrcList
			AddGroup(item)
		Next
	End Sub

	Public ReadOnly Property Count() As Integer
		Get
			Return m_objListDevicesGroupsByID.Count
		End Get
	End Property

	''' <summary>
	''' The Short ID widens to the Int64 key. An absent ID throws KeyNotFoundException rather than
	''' returning Nothing.
	''' </summary>
	Default Friend ReadOnly Property Item(ByVal GroupID As Short) As cDeviceGroup
		Get
			Return m_objListDevicesGroupsByID.Item(GroupID)
		End Get
	End Property
	Default Friend ReadOnly Property Item(ByVal GroupName As String) As cDeviceGroup
		Get
			Return m_objListDevicesGroupsByName.Item(GroupName)
		End Get
	End Property

	Friend ReadOnly Property ConnectedDeviceNumber(ByVal GroupName As String) As Short
		Get
			' Returns the number of the group's connected device at position 0; an unknown name
			' throws KeyNotFoundException.
			Return m_objListDevicesGroupsByName.Item(GroupName).ConnectedDevices(0).DeviceNumber
		End Get
	End Property
	Friend ReadOnly Property ConnectedDeviceNumber(ByVal GroupName As String, ByVal OrderNumber As Short) As Short
		Get
			Return m_objListDevicesGroupsByName.Item(GroupName).ConnectedDevices(OrderNumber).DeviceNumber
		End Get
	End Property

	''' <summary>The group at a one-based position in group ID order.</summary>
	Friend ReadOnly Property DeviceByIndex(ByVal Deviceindex As Int32) As cDeviceGroup
		Get
			' Positions count from 1: with IDs 3, 7 and 9, DeviceByIndex(2) reads Values(1) and
			' returns group 7, while 0 or 4 is out of range.
			Return m_objListDevicesGroupsByID.Values(Deviceindex - 1)
		End Get
	End Property

	Public ReadOnly Property DevicesGroupIDs() As List(Of Int64)
		Get
			' ToList returns a new list, so changing it does not alter the maps.
			Return m_objListDevicesGroupsByID.Keys.ToList
		End Get
	End Property
	Public ReadOnly Property DevicesGroupNames() As List(Of String)
		Get
			Return m_objListDevicesGroupsByName.Keys.ToList
		End Get
	End Property
	Friend ReadOnly Property DevicesGroup() As List(Of cDeviceGroup)
		Get
			Return m_objListDevicesGroupsByID.Values.ToList
		End Get
	End Property

	Public ReadOnly Property TotalDevicesInGroup(ByVal GroupID As Short) As Integer
		Get
			Return m_objListDevicesGroupsByID.Item(GroupID).GroupMaxDevices
		End Get
	End Property
	Public ReadOnly Property TotalDevicesInGroup(ByVal GroupName As String) As Integer
		Get
			Return m_objListDevicesGroupsByName.Item(GroupName).GroupMaxDevices
		End Get
	End Property

	Friend Sub AddGroup(ByVal item As cDeviceGroup)
		' Each map checks for duplicates on its own, so a group whose ID is already stored can
		' still be added by KeyName, and vice versa.
		If Not (m_objListDevicesGroupsByID.Keys.Contains(item.GroupID)) Then
			m_objListDevicesGroupsByID.Add(item.GroupID, item)
		End If
		Try
			If Not (m_objListDevicesGroupsByName.Keys.Contains(item.KeyName)) Then
				m_objListDevicesGroupsByName.Add(item.KeyName, item)
			End If
		Catch ex As Exception

		End Try
	End Sub
	Friend Sub AddRange(ByVal SrcList As List(Of cDeviceGroup))
		For Each item As cDeviceGroup In SrcList
			AddGroup(item)
		Next
	End Sub
	Friend Sub AddRange(ByVal SrcList As cDeviceGroup())
		For Each item As cDeviceGroup In SrcList
			AddGroup(item)
		Next
	End Sub

	Friend Sub Clear()
		' Remove all group list
		m_objListDevicesGroupsByID.Clear()
		m_objListDevicesGroupsByName.Clear()
	End Sub
	''' <summary>
	''' Unlike Clear, this keeps every group in both maps and only calls ClearAll on each one.
	''' </summary>
	Friend Sub ClearGroupsData()
		Dim intIndex As Integer
		For intIndex = 0 To m_objListDevicesGroupsByID.Count - 1
			m_objListDevicesGroupsByID.Values(intIndex).ClearAll()
		Next
	End Sub
	Public Function ContainsGroup(ByVal GroupID As Short) As Boolean
		Return m_objListDevicesGroupsByID.Keys.Contains(GroupID)
	End Function
	Public Function ContainsGroup(ByVal GroupName As String) As Boolean
		Return m_objListDevicesGroupsByName.Keys.Contains(GroupName)
	End Function
	''' <summary>
	''' Matches on KeyName only, so it finds any stored group that has the same name.
	''' </summary>
	Friend Function ContainsGroup(ByVal Group As cDeviceGroup) As Boolean
		Return m_objListDevicesGroupsByName.Keys.Contains(Group.KeyName)
	End Function

	Friend Overloads Function Remove(ByVal Group As cDeviceGroup) As Boolean
		' The name entry is removed first; the result reports only whether the ID entry was
		' present.
		m_objListDevicesGroupsByName.Remove(Group.KeyName)
		Return m_objListDevicesGroupsByID.Remove(Group.GroupID)
	End Function
	Public Overloads Function Remove(ByVal GroupID As Short) As Boolean
		' An unknown ID throws KeyNotFoundException here, before either map is touched.
		m_objDeviceGroup = m_objListDevicesGroupsByID.Item(GroupID)
		Return Remove(m_objDeviceGroup)
	End Function
	Public Overloads Function Remove(ByVal GroupName As String) As Boolean
		m_objDeviceGroup = m_objListDevicesGroupsByName.Item(GroupName)
		Return Remove(m_objDeviceGroup)
	End Function

	Friend Function CopyTo(ByRef TargetArray As cDeviceGroup()) As Boolean
		Try
			' The array is emptied before the copy, so slots past Count end up Nothing. A null or
			' too-short array makes the call return False, and a short one is already cleared by
			' then.
			Array.Clear(TargetArray, 0, TargetArray.Length)
			m_objListDevicesGroupsByID.Values.CopyTo(TargetArray, 0)
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
	Friend Function CopyTo(ByRef TargetList As List(Of cDeviceGroup)) As Boolean
		Try
			' A null list is replaced by a new one, which goes back to the caller through ByRef;
			' an existing list loses its old contents.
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

	''' <summary>
	''' Each enumeration gets a new instance with its own maps and index starting at 0, so later
	''' adds or removes here do not affect a loop in progress.
	''' </summary>
	Friend Function GetEnumerator() As IEnumerator(Of cDeviceGroup) Implements IEnumerable(Of cDeviceGroup).GetEnumerator
		' Return List instanse
		Return New cDevicesGroupsList(m_objListDevicesGroupsByID.Values.OfType(Of cDeviceGroup).ToList)
	End Function
	Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
		Return GetEnumerator()
	End Function

	' Enumeration
	Private m_index As Int16 = 0
	Private _current As cDeviceGroup
	Friend ReadOnly Property Current() As cDeviceGroup Implements IEnumerator(Of cDeviceGroup).Current
		Get
			' Throws only when the ID map is Nothing, as after Dispose; before the first MoveNext
			' the value is Nothing.
			If m_objListDevicesGroupsByID Is Nothing OrElse IsNothing(m_objListDevicesGroupsByID) Then
				Throw New InvalidOperationException()
			End If
			Return _current
		End Get
	End Property
	Private ReadOnly Property IEnumerator_Current() As Object Implements IEnumerator.Current
		Get
			Return Current
		End Get
	End Property
	Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext

		' Ends once m_index reaches Count. With more than 32767 groups, the Int16 increment
		' overflows.
		If m_index = m_objListDevicesGroupsByID.Count Then
			Return False
		End If
		_current = m_objListDevicesGroupsByID.Values(m_index)
		m_index += 1
		Return True
	End Function
	Public Sub Reset() Implements IEnumerator.Reset
		' MoveNext then starts again at the lowest ID.
		m_index = 0
		_current = Nothing
	End Sub

	''' <summary>
	''' Builds a SortedList from any sequence with key and value selectors chosen by the caller; a
	''' repeated key makes Add throw ArgumentException.
	''' </summary>
	Public Shared Function ToSortedList(Of TSource, TKey, TValue)(ByVal source As IEnumerable(Of TSource),
																  ByVal keySelector As Func(Of TSource, TKey),
																  ByVal valueSelector As Func(Of TSource, TValue)
																  ) As SortedList(Of TKey, TValue)
		Dim dictionary As New SortedList(Of TKey, TValue)

		For Each item As TSource In source
			dictionary.Add(keySelector(item), valueSelector(item))
		Next
		Return dictionary
	End Function

#Region "IDisposable Support"
	Private disposedValue As Boolean ' To detect redundant calls

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		' disposedValue stops repeat cleanup, and only the disposing path releases the maps and
		' the cached group.
		If Not Me.disposedValue Then
			If disposing Then
				DisposeObject(m_objListDevicesGroupsByID)
				DisposeObject(m_objListDevicesGroupsByName)
				DisposeObject(m_objDeviceGroup)
			End If
		End If
		Me.disposedValue = True
	End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

End Class
