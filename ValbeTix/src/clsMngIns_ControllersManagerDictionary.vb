Imports System.Collections.Concurrent
''' <summary>
'''  Class contains a dictionary of Role Instance object
''' </summary>
''' 
Public Class clsMngIns_ControllersManagerDictionary
    ''' <summary>
    ''' Keyed by controller ID; a ConcurrentDictionary so managers can be added, read and removed
    ''' from different threads.
    ''' </summary>
    Dim dicControllerManagers As ConcurrentDictionary(Of Integer, clsControllerManager)

    Sub New()
        dicControllerManagers = New ConcurrentDictionary(Of Integer, clsControllerManager)
        dicControllerManagers = New ConcurrentDictionary(Of Integer, clsControllerManager)
    End Sub

    ''' <summary>
    ''' Get controller manager by Controller ID
    ''' </summary>
    ''' <param name="prmControllerID"></param>
    ''' <returns></returns>
    Default Public ReadOnly Property Item(ByVal prmControllerID As Integer) As clsControllerManager

        Get
            ' Returns Nothing for an unknown ID instead of throwing, as the dictionary indexer
            ' would; callers must check for Nothing.
            Dim refReturnData As clsControllerManager = Nothing

            If dicControllerManagers.ContainsKey(prmControllerID) Then
                refReturnData = dicControllerManagers.Item(prmControllerID)
            End If

            Return refReturnData
        End Get

    End Property
    ''' <summary>
    ''' Return a list of all the controllers managers in this class' dictionary
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property LstManagers As List(Of clsControllerManager)

        Get
            ' ToList copies the values into a new list, so callers can iterate it while managers
            ' are added or removed.
            Return dicControllerManagers.Values.ToList
        End Get
    End Property

    ''' <summary>
    ''' Return a list of all the controllers configurations objects in this class' dictionary
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property LstControllers As List(Of cController)

        Get
            ' One cController per manager, in the dictionary's enumeration order, which is not
            ' guaranteed to match insertion order.
            Return (From controllerMgr In dicControllerManagers.Values Select controllerMgr.Controller).ToList
        End Get
    End Property
    ''' <summary>
    ''' Return a list of all the controllers IDs in this class' dictionary
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property LstControllersNumbers

        Get
            ' Declared without a type, so callers receive Object and must cast it to use the keys.
            Return dicControllerManagers.Keys
        End Get
    End Property

    ReadOnly Property Count As Integer
        Get
            Return dicControllerManagers.Count
        End Get
    End Property
    ''' <summary>
    ''' Add a new manager to the dictionary if its not there already
    ''' </summary>
    ''' <param name="prmControllerID"></param>
    ''' <param name="prmControlleManager"></param>
    Public Sub AddManager(ByVal prmControllerID As Integer, prmControlleManager As clsControllerManager)
        ' A duplicate ID is ignored: the manager already registered is kept and the new one is
        ' dropped without notice.
        If Not dicControllerManagers.ContainsKey(prmControllerID) Then
            dicControllerManagers.TryAdd(prmControllerID, prmControlleManager)
        End If
    End Sub
    ''' <summary>
    ''' Update an existing role manager object in the dictionary
    ''' </summary>
    ''' <param name="prmControllerID"></param>
    ''' <param name="prmControlleManager"></param>
    Public Sub UpdateManager(ByVal prmControllerID As Integer, prmControlleManager As clsControllerManager)
        If dicControllerManagers.ContainsKey(prmControllerID) Then
            ' TryUpdate replaces the entry only if it still equals prevEntryVal; an unknown ID is
            ' not inserted.
            Dim prevEntryVal As clsControllerManager = dicControllerManagers.Item(prmControllerID)
            dicControllerManagers.TryUpdate(prmControllerID, prmControlleManager, prevEntryVal)
        End If
    End Sub
    ''' <summary>
    ''' Remove an existing controller manager from the dictionary
    ''' </summary>
    ''' <param name="prmControllerID"></param>
    Public Function RemoveManager(ByVal prmControllerID As Integer) As clsControllerManager
        ' Returns Nothing when the ID is not present; otherwise returns the removed manager, which
        ' is not disposed here.
        Dim returnedValue As clsControllerManager = Nothing
        If dicControllerManagers.ContainsKey(prmControllerID) Then
            dicControllerManagers.TryRemove(prmControllerID, returnedValue)
        End If
        Return returnedValue
    End Function
    ''' <summary>
    ''' Clear the controller managers dictionary
    ''' </summary>
    Public Sub Clear()
        ' Empties the registry without disposing the managers.
        dicControllerManagers.Clear()
    End Sub

End Class
