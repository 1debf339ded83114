Imports SolnoLio
Imports SolnoLio.VelvonoTables
Imports DalnoMex

''' <summary>
''' Holds the table menu definitions keyed by menu id. The cachable, cache-at-start and history
''' lists are built once in the constructor, so later changes to the dictionary passed in show up in
''' lookups but not in those lists.
''' </summary>
Public Class clsMenuManager
    Implements IDisposable
#Region " Class Signals "

    Sub New(ByVal ClassesDefinitionSet As Generic.Dictionary(Of Integer, clsMenuObjects))
        ' the reason this class requires start up data of tbl_Parameters is because maybe
        ' we would like to change its running data that defined in its class definition xml
        m_listObjClassesDefinition = ClassesDefinitionSet
        ' The definitions must be assigned before these calls, since each Init method reads that
        ' dictionary and would throw on Nothing.
        InitClassesDefinitions() ' init class definitions
        InitCachableMenuIdsList() ' init cache ability menu ids list
        InitHistoryTableMenuIdsList() 'init history table list
        InitCachableMenuIdsAtSystemStartList()
    End Sub

#End Region

#Region " Public Methods "


    ''' <summary>
    ''' Returns an empty string rather than throwing for an unknown menu id.
    ''' </summary>
    Public Function MenuName(ByVal MenuID As Integer) As String
        If MenuNotExist(MenuID) Then Return ""

        Return m_listObjClassesDefinition(MenuID).MenuName
    End Function


    ''' <summary>
    ''' The first menu object is the menu's main class, so the menu must have at least one. The
    ''' definition is also left in m_objMenuDef.
    ''' </summary>
    Public Function MenuMainClassName(ByVal MenuID As Integer) As String
        If MenuNotExist(MenuID) Then Return ""

        m_objMenuDef = m_listObjClassesDefinition(MenuID)

        Return m_objMenuDef.MenuObjects(0).ClassName
    End Function

    ''' <summary>
    ''' The classes the menu names after its main one: the tables its main table reads with.
    ''' </summary>
    Public Function MenuRelatedClassNames(ByVal MenuID As Integer) As List(Of String)
        If MenuNotExist(MenuID) Then Return New List(Of String)

        Return m_listObjClassesDefinition(MenuID).MenuObjects.Skip(1).Select(Function(x) x.ClassName).ToList
    End Function

    Public Function GetTableMenusIDs() As List(Of Integer)
        Return m_listObjClassesDefinition.Keys.ToList
    End Function

    ''' <summary>
    ''' Returns the list itself, not a copy, so a caller that edits it changes what this manager
    ''' reports.
    ''' </summary>
    Public ReadOnly Property CachableMenuIds() As List(Of Integer)
        Get
            Return m_objCachableMenuIDs
        End Get
    End Property
    ''' <summary>
    ''' will return the menu ids that should be cached at system start.
    ''' </summary>
    ''' <value></value>
    Public ReadOnly Property CachableMenuIdsAtSystemStart() As List(Of Integer)
        Get
            Return m_objCachableMenuIDsAtSystemStart
        End Get
    End Property
    ''' <summary>
    ''' Holds the menu ID as the key and menu name as the value of all menus that contain history table
    ''' in them. It is implemented as menuID (int) key and menu name as the value.
    ''' It is initialized at the class start up and it is used when caching the List of Hostory table
    ''' from the data base.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HistoryTableMenuItems() As Dictionary(Of Integer, String)
        Get
            Return m_objHistoryTableMenuItems
        End Get
    End Property

    Public Function IsTableMenuCacheAvailable(ByVal MenuID As Integer) As Boolean
        If MenuNotExist(MenuID) Then Return False
        Return m_listObjClassesDefinition(MenuID).CacheAvailability
    End Function

    Public Function IsHistoryTable(ByVal MenuID As Integer) As Boolean
        If MenuNotExist(MenuID) Then Return False
        Return m_listObjClassesDefinition(MenuID).IsHistoryTable
    End Function

    ''' <summary>
    ''' Returns -1 for an unknown menu. As with MenuMainClassName, the menu needs at least one menu
    ''' object.
    ''' </summary>
    Public Function GetCommandID(ByVal MenuID As Integer) As Integer

        If MenuNotExist(MenuID) Then Return -1
        Return m_listObjClassesDefinition(MenuID).MenuObjects(0).ControllerCommandID
    End Function

    ''' <summary>
    ''' String.Equals compares ordinally and case-sensitively. The first match in dictionary order
    ''' wins, and menus with no menu objects are skipped, so -1 means no match.
    ''' </summary>
    Public Function GetMenuIDByClassName(ByVal ClassName As String) As Integer
        For Each MenuEntry As KeyValuePair(Of Integer, clsMenuObjects) In m_listObjClassesDefinition
            If MenuEntry.Value IsNot Nothing AndAlso _
                MenuEntry.Value.MenuObjects.Count > 0 AndAlso _
                MenuEntry.Value.MenuObjects(0).ClassName.Equals(ClassName) Then

                Return MenuEntry.Key
            End If
        Next
        Return -1
    End Function


#End Region

#Region " Private Methods "

    Private Function MenuExist(ByVal MenuID As Integer) As Boolean
        Return m_listObjClassesDefinition.ContainsKey(MenuID)
    End Function

    Private Function MenuNotExist(ByVal MenuID As Integer) As Boolean
        Return Not m_listObjClassesDefinition.ContainsKey(MenuID)
    End Function

    Private Sub InitCachableMenuIdsList()
        m_objCachableMenuIDs = New List(Of Integer)

        ' move all cache ability into the list
        For Each MenuID As Integer In m_listObjClassesDefinition.Keys
            ' Menus without menu objects are left out even when cachable, so every id in this list
            ' has a first menu object to read.
            If m_listObjClassesDefinition(MenuID).CacheAvailability AndAlso _
                m_listObjClassesDefinition(MenuID).MenuObjects.Count > 0 Then

                m_objCachableMenuIDs.Add(MenuID)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Initializes a list that holds the menu IDs of all menus that should be cached at system start.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitCachableMenuIdsAtSystemStartList()
        m_objCachableMenuIDsAtSystemStart = New List(Of Integer)
        ' move all cache ability into the list
        For Each MenuID As Integer In m_listObjClassesDefinition.Keys
            ' Same rule as the cachable list: a menu with no menu objects is never cached at
            ' start.
            If m_listObjClassesDefinition(MenuID).CacheAtSystemStart AndAlso _
                m_listObjClassesDefinition(MenuID).MenuObjects.Count > 0 Then
                m_objCachableMenuIDsAtSystemStart.Add(MenuID)
            End If
        Next
    End Sub
    Private Sub InitHistoryTableMenuIdsList()
        m_objHistoryTableMenuItems = New Dictionary(Of Integer, String) ' (MenuId Int, MenuName String)
        ' move all History Tables into the dictionary
        For Each MenuID As Integer In m_listObjClassesDefinition.Keys
            ' Add throws on a duplicate key, but the ids come from the dictionary's own keys, so
            ' each appears only once.
            If m_listObjClassesDefinition(MenuID).IsHistoryTable Then
                ' add a new entry for current history table
                m_objHistoryTableMenuItems.Add(MenuID, m_listObjClassesDefinition(MenuID).MenuName)
            End If
        Next
    End Sub
    Private m_listObjClassesDefinition As New Dictionary(Of Integer, clsMenuObjects) 'all table definitions
    Private m_objMenuDef As clsMenuObjects
    Private m_objCachableMenuIDs As List(Of Integer) ' expending tables MenuID
    Private m_objCachableMenuIDsAtSystemStart As List(Of Integer) ' expending tables MenuID
    Private m_objHistoryTableMenuItems As New Dictionary(Of Integer, String)
#End Region

#Region " Menu Full Definition "

    Private Sub InitClassesDefinitions()
        Try
            Dim list7 = (From k In m_listObjClassesDefinition Order By k.Key Select k.Key).ToList()
        Catch ex As Exception

        End Try
        Try
            Dim list8 = (From k In m_listObjClassesDefinition Order By k.Key Select k.Value.MenuID & "-" & k.Value.MenuName).ToList()
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsMenuManager", "InitClassesDefinitions", 0, 0, "Could not initialize ")
            Return
        End Try
    End Sub


#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
