' Maps menus to controller command classes and models the menu tree. A clsMenuObjects holds one
' menu's settings and fills its MenuObjects list through one of its constructors: from a single
' class name, from parallel lists of names and command IDs, or by parsing a semicolon-separated
' definition string. Each entry is a clsClassDefinition that clears ObjectCreated on invalid
' input, and only entries still flagged True are kept. cMenu extends clsMenuItem with a SubMenus
' tree that is searched by name, ID or set-point page. Recursive searches wrap each child in a
' temporary cMenu through SubMenu. The remaining classes only carry data.
Imports DalnoMex

Public Class clsMenuObjects

    Public Property MenuName As String
    Public Property MenuID As Integer
    ''' <summary>
    ''' Initialised at declaration, before any constructor body runs, so every CreateClassDefinition
    ''' overload can add to it without creating it first.
    ''' </summary>
    Public Property MenuObjects As List(Of clsClassDefinition) = New List(Of clsClassDefinition)

    Public Property ClassesDefinition As String
    Public Property CacheAvailability As Boolean    'Cache must be set both in MenuObject table and in Object Properties
    Public Property DependentTable As String
    Public Property IsHistoryTable As Boolean   'Each MenuObject assume to be one table (next release will change it). Defined by IsHistory property on login table Tabs definition
    Public Property CacheAtSystemStart As Boolean
    Public Property IsBackToMainScreenAfterSPSave As Boolean
    Public Property TableRefreshRate As Integer
    Public Property IsSendToAll As Boolean
    Public Sub New(ByVal MenuName As String, ByVal MenuID As Integer, ByVal CacheAvailability As Boolean, ByVal IsHistoryTable As Boolean, ByVal IsBackToMainScreenAfterSPSave As Boolean, TableRefreshRate As Integer, IsSendToAll As Boolean)
        Me.MenuName = MenuName
        Me.MenuID = MenuID
        Me.CacheAvailability = CacheAvailability
        Me.IsHistoryTable = IsHistoryTable
        Me.IsBackToMainScreenAfterSPSave = IsBackToMainScreenAfterSPSave
        Me.TableRefreshRate = TableRefreshRate
        Me.IsSendToAll = IsSendToAll
    End Sub

    Public Sub New(ByVal MenuName As String, ByVal MenuID As Integer, ByVal CacheAvailability As Boolean, ByVal ClassName As String, ByVal CommandID As Integer, ByVal CommandVersion As Integer, ByVal IsHistoryTable As Boolean, ByVal IsBackToMainScreenAfterSPSave As Boolean, TableRefreshRate As Integer, IsSendToAll As Boolean)
        ' Chains to the base constructor so the shared settings are set before the single entry is
        ' created; the entry is only added if the class name is non-empty and CommandID is at
        ' least 2.
        Me.New(MenuName, MenuID, CacheAvailability, IsHistoryTable, IsBackToMainScreenAfterSPSave, TableRefreshRate, IsSendToAll)
        CreateClassDefinition(ClassName, CommandID, CommandVersion)

    End Sub

    Public Sub New(ByVal MenuName As String, ByVal MenuID As Integer, CacheAvailability As Boolean, CacheAtSystemStart As Boolean, ClassSNameS As List(Of String), CommandsIDs As List(Of Integer), ByVal DependentTable As String, IsHistoryTable As Boolean, ByVal IsBackToMainScreenAfterSPSave As Boolean, TableRefreshRate As Integer, IsSendToAll As Boolean)
        ' DependentTable and CacheAtSystemStart are set only by this overload; the other
        ' constructors leave them Nothing and False.
        Me.New(MenuName, MenuID, CacheAvailability, IsHistoryTable, IsBackToMainScreenAfterSPSave, TableRefreshRate, IsSendToAll)
        CreateClassDefinition(ClassSNameS, CommandsIDs)
        Me.DependentTable = DependentTable
        Me.CacheAtSystemStart = CacheAtSystemStart
    End Sub

    Public Sub New(ByVal MenuName As String, ByVal MenuID As Integer, ByVal CacheAvailability As Boolean, ByVal MenuObjectsDefinition As String, ByVal IsHistoryTable As Boolean, ByVal IsBackToMainScreenAfterSPSave As Boolean, TableRefreshRate As Integer, IsSendToAll As Boolean)
        Me.New(MenuName, MenuID, CacheAvailability, IsHistoryTable, IsBackToMainScreenAfterSPSave, TableRefreshRate, IsSendToAll)
        ' ClassesDefinition must be assigned before the call, because the parameterless
        ' CreateClassDefinition reads it rather than taking a parameter.
        ClassesDefinition = MenuObjectsDefinition
        CreateClassDefinition()
    End Sub



    ''' <summary>
    ''' Parses ClassesDefinition as entries separated by ';', each handed to the parsing constructor
    ''' of clsClassDefinition; for example "Name:A,CommandID:5;" yields two pieces, and the trailing
    ''' empty piece fails its name check and is dropped.
    ''' </summary>
    Private Sub CreateClassDefinition()

        Dim arrClassDef As String() = ClassesDefinition.Split(";"c)
        Dim clsTmp As clsClassDefinition
        For Each strClassDef As String In arrClassDef
            clsTmp = New clsClassDefinition(strClassDef)
            If clsTmp.ObjectCreated Then MenuObjects.Add(clsTmp)
        Next

    End Sub
    ''' <summary>
    ''' Pairs names and IDs by index, so CommandID must have at least as many items as ClassesNames;
    ''' every entry gets command version 0.
    ''' </summary>
    Private Sub CreateClassDefinition(ClassesNames As List(Of String), CommandID As List(Of Integer))
        Dim clsTmp As clsClassDefinition
        For intCnt As Integer = 0 To ClassesNames.Count - 1
            clsTmp = New clsClassDefinition(ClassesNames(intCnt), CommandID(intCnt), 0)
            If clsTmp.ObjectCreated Then MenuObjects.Add(clsTmp)
        Next
    End Sub

    ''' <summary>
    ''' Adds at most one entry; a rejected definition leaves MenuObjects unchanged.
    ''' </summary>
    Private Sub CreateClassDefinition(ClassName As String, CommandID As Integer, CommandVersion As Integer)
        Dim clsTmp As clsClassDefinition
        clsTmp = New clsClassDefinition(ClassName, CommandID, CommandVersion)
        If clsTmp.ObjectCreated Then MenuObjects.Add(clsTmp)
    End Sub

End Class



''' <summary>
''' One controller class binding, built either by parsing "key:value" pairs or from direct values;
''' callers must check ObjectCreated before using it, because a rejected object still holds whatever
''' fields were set before the failure.
''' </summary>
Public Class clsClassDefinition
    Public ClassName As String = String.Empty
    Public ControllerCommandID As Integer = 0
    Public ControllerCommandVersion As Integer = 0
    Public MenuName As String = String.Empty
    Public MenuID As Integer


    ''' <summary>
    ''' Starts True and is cleared only on a failed check, so a definition string without any Name
    ''' pair still counts as created, with ClassName left empty.
    ''' </summary>
    Public ObjectCreated As Boolean = True

    ''' <summary>
    ''' The member names are compared through ToString with the keys in the text, so the accepted
    ''' keys are exactly "Name", "CommandID" and "Version", case-sensitive.
    ''' </summary>
    Private Enum ClassProperties
        Name = 0
        CommandID = 1
        Version = 2
    End Enum

    ''' <summary>
    ''' Positions inside a "key:value" split: index 0 is the key and index 1 is the value; any text
    ''' after a second colon is ignored.
    ''' </summary>
    Const PropName As Byte = 0
    Const PropValue As Byte = 1

    Public Sub New(ByVal ClassDefinition As String)

        Dim strTmp As String()
        Dim strTmp2 As String()

        ' Pairs are separated by ',' and double quotes are stripped everywhere, so
        ' "Name":"Pump","CommandID":"12" gives ClassName Pump and ControllerCommandID 12, with the
        ' version left at 0.
        strTmp = ClassDefinition.Split(","c)


        For Each strItem As String In strTmp

            strTmp2 = strItem.Split(":"c)
            ' An empty key rejects the whole definition, which also covers an empty or all-space
            ' input string.
            If Trim(strTmp2(PropName)).Replace("""", "") = "" Then
                ObjectCreated = False
                Exit Sub
            End If
            ' Checks the length first so that a pair with no colon is rejected rather than indexed
            ' past its end.
            If strTmp2.Length <= PropValue OrElse Trim(strTmp2(PropValue)).Replace("""", "") = "" Then
                ObjectCreated = False
                Exit Sub
            End If

            ' Keys are not trimmed before the comparison, so " Name" with a leading space matches
            ' nothing and its pair is silently ignored, as is any unknown key.
            If strTmp2(PropName).Replace("""", "") = ClassProperties.Name.ToString Then ClassName = strTmp2(PropValue).Replace("""", "")
            If strTmp2(PropName).Replace("""", "") = ClassProperties.CommandID.ToString Then
                If Not IsNumeric(strTmp2(PropValue).Replace("""", "")) Then
                    ObjectCreated = False
                    Exit Sub
                End If
                ' Accepts 2 to 255 inclusive; a fractional text such as 12.6 passes this check and
                ' CInt then rounds it to 13.
                If CDbl(strTmp2(PropValue).Replace("""", "")) < 2 Or CDbl(strTmp2(PropValue).Replace("""", "")) > 255 Then
                    ObjectCreated = False
                    Exit Sub
                End If
                ControllerCommandID = CInt(strTmp2(PropValue).Replace("""", ""))
            End If

            If strTmp2(PropName).Replace("""", "") = ClassProperties.Version.ToString Then  'Different commands levels
                If Not IsNumeric(strTmp2(PropValue).Replace("""", "")) Then
                    ObjectCreated = False
                    Exit Sub
                End If
                ' Only a lower bound of 1 applies to the version; there is no upper limit.
                If CDbl(strTmp2(PropValue).Replace("""", "")) < 1 Then
                    ObjectCreated = False
                    Exit Sub
                End If
                ControllerCommandVersion = CInt(strTmp2(PropValue).Replace("""", ""))


            End If
        Next

    End Sub

    ''' <summary>
    ''' Direct construction applies fewer checks than parsing: only an empty or Nothing class name
    ''' and a CommandID below 2 are rejected, with no upper bound on the ID and no check on the
    ''' version.
    ''' </summary>
    Public Sub New(ByVal ClassName As String, ByVal CommandID As Integer, ByVal CommandVersion As Integer, Optional MenuName As String = "", Optional MenuID As Integer = 0)

        If ClassName = "" Then
            ObjectCreated = False
            Exit Sub
        End If

        If CommandID < 2 Then
            ObjectCreated = False
            Exit Sub
        End If
        Me.ClassName = ClassName
        ControllerCommandID = CommandID

        ControllerCommandVersion = CommandVersion
        Me.MenuID = MenuID
        Me.MenuName = MenuName
    End Sub
End Class

''' <summary>
''' Holds a flat set of ClassDefinition records.
''' </summary>
Friend Class MenuTablesDefinition
    Public MenuTablesSet As List(Of ClassDefinition) = New List(Of ClassDefinition)
End Class

''' <summary>
''' Data record for one class binding, with a nested SetPoint list of further records and a history
''' flag.
''' </summary>
Friend Class ClassDefinition
    Public ClassName As String = String.Empty
    Public ControllerCommandID As Integer = 0
    Public MenuName As String
    Public MenuID As Integer
    Public SetPoint As List(Of ClassDefinition) = New List(Of ClassDefinition)
    Dim strClassDefinition As String
    Public IsHistory As Boolean
End Class

Public Class cMenu
    Inherits clsMenuItem


    ''' <summary>
    ''' Every constructor creates its own collections, page and set-point dictionary, so no two
    ''' cMenu instances share them unless the copy constructor passes them on.
    ''' </summary>
    Sub New()
        lsMenuCss = New List(Of String)
        listCommandID = New List(Of Object)
        MenuMultiLanguageNames = New List(Of String)
        SubMenus = New List(Of clsMenuItem)
        m_objPage = New clsPage
        m_objSetPointPage = New Dictionary(Of String, clsPage)
        DynamicListsTable = New DataTable
    End Sub
    Sub New(_ID As Integer, _Name As String)
        lsMenuCss = New List(Of String)
        listCommandID = New List(Of Object)
        SubMenus = New List(Of clsMenuItem)
        MenuMultiLanguageNames = New List(Of String)
        ID = _ID
        MenuName = _Name
        m_objPage = New clsPage
        m_objSetPointPage = New Dictionary(Of String, clsPage)
        DynamicListsTable = New DataTable
    End Sub

    Sub New(_ID As Integer)
        lsMenuCss = New List(Of String)
        listCommandID = New List(Of Object)
        SubMenus = New List(Of clsMenuItem)
        MenuMultiLanguageNames = New List(Of String)
        ID = _ID
        m_objPage = New clsPage
        m_objSetPointPage = New Dictionary(Of String, clsPage)
        DynamicListsTable = New DataTable
    End Sub

    Sub New(_ID As Integer, _Name As String, _ParentID As Integer, _ParentName As String)
        lsMenuCss = New List(Of String)
        listCommandID = New List(Of Object)
        SubMenus = New List(Of clsMenuItem)
        MenuMultiLanguageNames = New List(Of String)
        ID = _ID
        MenuName = _Name
        MenuParentID = _ParentID
        MenuParentName = _ParentName
        m_objPage = New clsPage
        m_objSetPointPage = New Dictionary(Of String, clsPage)
        DynamicListsTable = New DataTable
    End Sub

    ''' <summary>
    ''' Copies the IDs, names and child references into new lists, shares the same DynamicListsTable
    ''' object, and starts with an empty page and set-point dictionary; wrappers built here
    ''' therefore lack the source's set-point pages.
    ''' </summary>
    Sub New(_Menu As clsMenuItem)
        lsMenuCss = New List(Of String)
        listCommandID = New List(Of Object)
        ID = _Menu.ID
        MenuMultiLanguageNames = New List(Of String)
        SubMenus = New List(Of clsMenuItem)
        MenuMultiLanguageNames.AddRange(_Menu.MenuMultiLanguageNames)
        MenuName = _Menu.MenuName
        MenuParentID = _Menu.MenuParentID
        MenuParentName = _Menu.MenuParentName
        SubMenus.AddRange(_Menu.SubMenus)
        m_objPage = New clsPage
        m_objSetPointPage = New Dictionary(Of String, clsPage)
        DynamicListsTable = _Menu.DynamicListsTable
    End Sub

#Region "Down the tree"
    ''' <summary>
    ''' Appends without checking for duplicates, so two children can share an ID or name, and
    ''' lookups then return the first one.
    ''' </summary>
    Friend Sub AddItem(item As clsMenuItem)
        SubMenus.Add(item)
    End Sub

    Friend Sub AddItem(_ID As Integer, _Name As String, _ParentID As Integer, _ParentName As String)
        Dim item As cMenu
        item = New cMenu(_ID, _Name, _ParentID, _ParentName)
        SubMenus.Add(item)
    End Sub
#End Region

#Region "By ID"
    ''' <summary>
    ''' Checks this node, then its direct children, and only when no direct child matches descends
    ''' depth-first through each child in turn; returns Nothing when the name is absent from the
    ''' whole subtree.
    ''' </summary>
    Friend Function FindItem(ItemName As String) As cMenu
        Dim r As cMenu
        If MenuName = ItemName Then
            FindItem = Me
        Else
            If SubMenus.Count = 0 Then
                FindItem = Nothing
            Else
                If SubMenus.FirstOrDefault(Function(x) x.MenuName = ItemName) Is Nothing Then
                    For I As Integer = 0 To SubMenus.Count - 1
                        ' Wraps the child so the search can recurse into it; any match found
                        ' inside is one of the stored descendants, not a copy.
                        r = SubMenu(SubMenus(I).ID)
                        r = r.FindItem(ItemName)
                        If r IsNot Nothing Then Return r
                    Next

                End If
                Return SubMenus.FirstOrDefault(Function(x) x.MenuName = ItemName)
            End If
        End If
    End Function

    ''' <summary>
    ''' Same search order as the name overload but keyed on ID.
    ''' </summary>
    Friend Function FindItem(ItemID As Integer) As cMenu
        Dim r As cMenu
        If ID = ItemID Then
            FindItem = Me
        Else
            If SubMenus.Count = 0 Then
                FindItem = Nothing
            Else
                If SubMenus.FirstOrDefault(Function(x) x.ID = ItemID) Is Nothing Then
                    For I As Integer = 0 To SubMenus.Count - 1
                        r = SubMenu(SubMenus(I).ID)
                        r = r.FindItem(ItemID)
                        If r IsNot Nothing Then Return r
                    Next

                End If
                Return SubMenus.FirstOrDefault(Function(x) x.ID = ItemID)
            End If
        End If
    End Function

    ''' <summary>
    ''' Searches only two levels: direct children by ID, then grandchildren whose first set-point
    ''' page has a matching MenuID; deeper nodes are never examined.
    ''' </summary>
    Friend Function FindSetPointItem(ItemID As Integer) As cMenu
        Dim r As cMenu
        If ID = ItemID Then
            FindSetPointItem = Me
        Else
            If SubMenus.Count = 0 Then
                FindSetPointItem = Nothing
            Else
                If SubMenus.FirstOrDefault(Function(x) x.ID = ItemID) Is Nothing Then
                    For I As Integer = 0 To SubMenus.Count - 1
                        r = SubMenu(SubMenus(I).ID)
                        For intCnt As Integer = 0 To r.SubMenus.Count - 1
                            If r.SubMenus(intCnt).m_objSetPointPage.Count <> 0 Then
                                If r.SubMenus(intCnt).m_objSetPointPage.Values(0).MenuID = ItemID Then
                                    ' Reads the grandchild from the original tree, because the
                                    ' wrapper from SubMenu has an empty set-point dictionary.
                                    r = SubMenus(I).SubMenus(intCnt)
                                    If r IsNot Nothing Then Return r
                                End If
                            End If
                        Next

                    Next

                End If
                Return SubMenus.FirstOrDefault(Function(x) x.ID = ItemID)
            End If
        End If
    End Function

    ''' <summary>
    ''' Converts the Clone result to clsMenuItem and wraps it in the copy constructor, so the
    ''' returned menu has fresh pages and an empty set-point dictionary.
    ''' </summary>
    Friend Function ExportToLanguage() As cMenu
        Dim itmTmp As clsMenuItem
        Dim mnuTmp As cMenu

        itmTmp = CType(Clone(), clsMenuItem)
        mnuTmp = New cMenu(itmTmp)

        Return mnuTmp
    End Function

#End Region

    ''' <summary>
    ''' Returns False both when the ID is not found and when the node has no children.
    ''' </summary>
    Friend Function MenuHasKids(MenuID As Integer) As Boolean
        Dim item As clsMenuItem = FindItem(MenuID)

        If item Is Nothing Then
            Return False
        Else
            If item.SubMenus.Count = 0 Then
                Return False
            Else
                Return True

            End If
        End If
    End Function

    ''' <summary>
    ''' FindItem returns Nothing for an unknown ID, so the ID must exist in the tree before this
    ''' call; the same holds for MenuKidsNames and MenuKids.
    ''' </summary>
    Friend Function MenuKidsIDs(MenuID As Integer) As List(Of Integer)
        Dim result As List(Of Integer) = New List(Of Integer)
        Dim item As clsMenuItem = FindItem(MenuID)

        If item.SubMenus.Count > 0 Then result = (From x In item.SubMenus Select x.ID).ToList
        Return result
    End Function

    Friend Function MenuKidsNames(MenuID As Integer) As List(Of String)
        Dim result As List(Of String) = New List(Of String)
        Dim item As clsMenuItem = FindItem(MenuID)

        If item.SubMenus.Count > 0 Then result = (From x In item.SubMenus Select x.MenuName).ToList
        Return result
    End Function

    Friend Function MenuKids(MenuID As Integer) As List(Of clsMenuItem)
        Dim result As List(Of clsMenuItem) = New List(Of clsMenuItem)
        Dim item As clsMenuItem = FindItem(MenuID)

        ' Returns the node's live SubMenus list when it has children, so changes to the result
        ' change the tree, but a new empty list otherwise.
        If item.SubMenus.Count > 0 Then result = item.SubMenus
        Return result
    End Function

    ''' <summary>
    ''' Returns 0 for an unknown ID as well as for a childless node.
    ''' </summary>
    Friend Function TotalMenuKids(MenuID As Integer) As Integer
        Dim item As clsMenuItem = FindItem(MenuID)

        If item Is Nothing Then
            Return 0
        Else
            Return item.SubMenus.Count
        End If
    End Function

    ''' <summary>
    ''' Builds a new wrapper on each call; it is only called with IDs taken from SubMenus, so a
    ''' matching child exists, and the first one wins if IDs repeat.
    ''' </summary>
    Private Function SubMenu(MenuID As Integer) As cMenu
        Dim item As clsMenuItem = SubMenus.FirstOrDefault(Function(x) x.ID = MenuID)
        Return New cMenu(item)
    End Function

    Friend Function MenuItemName(MenuID As Integer) As String
        Dim item As clsMenuItem

        ' Answers directly for this node; an unknown ID gives an empty string.
        If MenuID = ID Then Return MenuName

        item = FindItem(MenuID)

        If item IsNot Nothing Then
            Return item.MenuName
        Else
            Return ""
        End If
    End Function

    Friend Function MenuParent_Name(MenuID As Integer) As String
        Dim item As clsMenuItem

        ' For this node returns its own parent name; an unknown ID gives an empty string.
        If MenuID = ID Then Return MenuParentName


        item = FindItem(MenuID)

        If item IsNot Nothing Then
            Return item.MenuParentName
        Else
            Return ""
        End If
    End Function

End Class

''' <summary>
''' Holds a menu ID, a parent ID, a class name, a dependent table ID kept as text, and a message,
''' all set together by the constructor and each exposed by a read-write property.
''' </summary>
Friend Class clsControllerDependentTable
    Private m_intMenuId As Integer
    Private m_intParentId As Integer
    Private m_strClassName As String
    Private m_intDepTableId As String
    Private m_strMessage As String

    Public Sub New(ByVal MenuID As Integer, ByVal ParentID As Integer, ByVal ClassName As String, ByVal DepTableId As String, ByVal Message As String)
        m_intMenuId = MenuID
        m_intParentId = ParentID
        m_strClassName = ClassName
        m_intDepTableId = DepTableId
        m_strMessage = Message
    End Sub

    Public Property MenuID As Integer
        Get
            Return m_intMenuId
        End Get
        Set(value As Integer)
            m_intMenuId = value
        End Set
    End Property

    Public Property ParentID As Integer
        Get
            Return m_intParentId
        End Get
        Set(value As Integer)
            m_intParentId = value
        End Set
    End Property

    Public Property ClassName As String
        Get
            Return m_strClassName
        End Get
        Set(value As String)
            m_strClassName = value
        End Set
    End Property

    Public Property DepTableId As String
        Get
            Return m_intDepTableId
        End Get
        Set(value As String)
            m_intDepTableId = value
        End Set
    End Property

    Public Property Message As String
        Get
            Return m_strMessage
        End Get
        Set(value As String)
            m_strMessage = value
        End Set
    End Property
End Class
