' Builds a controller's menu tree, page layouts, set point pages and field metadata from JSON
' metadata files, keeping only the rows that match the controller's family, ventilation type,
' level control and version. The constructor runs every step in a fixed order. It loads and
' filters the menu list, builds the cMenu tree and its clsMenuObjects definitions, then replaces
' m_dtWorkingTable with the page elements table and attaches elements, set point pages and message
' controls to the tree. Steps pass data through shared fields, mainly m_dtWorkingTable and the
' scratch selection m_listQueryResultRows, so each step depends on what the one before left there.
' Failures are logged rather than thrown, and callers read the results through ExportMenu,
' ExportClassesDefinition and MetaData.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ControllerConfiguration
Imports DalnoMex


Public Class clsControllerLayoutParser
    Implements IDisposable

    ''' <summary>
    ''' Holds the filtered menu list until LoadMenuPagesElementsFromFileToDatatable replaces it with
    ''' the filtered page elements table. Every method after that point reads page element rows from
    ''' it, and ChangePageElements removes rows from it by position.
    ''' </summary>
    Private m_dtWorkingTable As DataTable
    ''' <summary>
    ''' Filtered dynamic lists, with key/value rows per list name; BuildDynamicListsTable projects
    ''' it onto the root menu while the tree is being built.
    ''' </summary>
    Private m_dtWorkingDynamicListsTable As DataTable
    ''' <summary>
    ''' Menu list rows whose ParentID is empty, copied by CreateMainMenuSetPoints before
    ''' m_dtWorkingTable is replaced, so that SetMenuSetPointElement can still read set point menu
    ''' settings later.
    ''' </summary>
    Private m_dtWorkingSetPointTable As DataTable
    Private Shared m_objAvoidFileError As Object = New Object
    Private m_strMenuFile As String
    Private m_strPageElementsFile As String
    Private m_strDynamicListsFile As String
    Private m_strMDTFile As String
    Private m_strXMLFile As String
    ''' <summary>
    ''' The versions are stored as Int16 although the constructor receives Integer values, so the
    ''' implicit narrowing throws for values outside -32768..32767.
    ''' </summary>
    Private m_intControllerMemoryVersion As Int16
    Private m_intControllerMajorVersion As Int16
    Private m_intControllerMinorVersion As Int16
    ''' <summary>
    ''' Set by SetVentilationType; its enum name is substituted into the LIKE filters for menus,
    ''' dynamic lists, page elements and the tables grid metadata.
    ''' </summary>
    Private m_enumVentType As eVentType

    Private m_objMenu As cMenu
    ''' <summary>
    ''' Menu definitions keyed by menu ID: sub menus from CreateSubMenu, and set point pages under
    ''' 100000 plus their command number. Adding an existing key throws, which the callers either
    ''' catch or check for first.
    ''' </summary>
    Private m_listMenuTablesDefinition As New Dictionary(Of Integer, clsMenuObjects)
    Private m_enumControllerFamilyType As ControllerTypeFamily

    Private m_enumLevelControl As LevelControl
    Private m_boolIsFeedByQuantity As Boolean
    Private m_enumIsNaturalVentilation As NaturalVent
    Private m_enumRSW2Type As RSW2_TYPES

    ''' <summary>
    ''' Scratch selection shared by many steps: a method assigns it and then calls helpers such as
    ''' GetMenuByVersion, AddMessageContol or GetRemovingSetPointRowIdx that read it, so the order
    ''' of assignment and call matters.
    ''' </summary>
    Private m_listQueryResultRows As IEnumerable(Of DataRow)
    Private m_listQueryResultSetPointRows As IEnumerable(Of DataRow)
    ''' <summary>
    ''' Main menu rows chosen in CreateTheMainMenuStructure; CreateMainMenuSubItems walks them to
    ''' build the second menu level.
    ''' </summary>
    Private m_listMainMenuRow As New List(Of DataRow)
    ''' <summary>
    ''' Starts True and is only ever set to False; a missing metadata file makes the constructor
    ''' return early without changing it.
    ''' </summary>
    Private m_boolCreatingMenuLayoutSucceded As Boolean = True

    ''' <summary>
    ''' Sorted, distinct IDs of every menu list row with a ParentID other than '0' and a non-empty
    ''' MenuID, including deeper levels and rows with an empty ParentID. LoadDependentTables and
    ''' LoadPageElementsFromFile iterate it after the menu list itself has been disposed.
    ''' </summary>
    Private m_listIntAllSubMenusIDs As List(Of Integer)

    Private m_listDependentTables As New List(Of clsControllerDependentTable)
    Private m_mdtDataTable As DataTable

    ''' <summary>
    ''' Needed for ControllerType.DemoRTC, whose family and ventilation type are read from it.
    ''' </summary>
    Private m_designHolder As DesignSpecificationsHolder
    ''' <summary>
    ''' Separator array for String.Split when AffectedMenus text such as "4;9" is split into its
    ''' entries.
    ''' </summary>
    Private m_arrAffectedMenusSeperators() As String = {ElementsSeperator}
    Protected m_enumMDTType As DataLoadingType
    ''' <summary>
    ''' Callback that takes a dependent table's class name and returns a message; a non-empty
    ''' message makes ChangePageElements replace that table's page content with a message control.
    ''' </summary>
    Private IsTblDisplay As Func(Of String, String)
    ''' <summary>
    ''' Callback returning extension box names keyed by number; CheckExtensionBox uses them to
    ''' rebuild the Tab element of menu 57.
    ''' </summary>
    Private BoxesNumber As Func(Of Dictionary(Of Integer, String))


    Protected m_objConfigurator As clsControllerConfiguratorManager

    Private m_boolIsRestrictedFeed As Boolean


#Region "Constants"
    Private Const XML_MDT_IOTYPES As String = "IOTypes"
    Private Const XML_MDT_GROUPID As String = "GroupID"

    ''' <summary>
    ''' Page element values have three separator levels: elements are split by ';', properties by
    ''' ',', and each property is Name:Value, as ParseElements reads them.
    ''' </summary>
    Private Const ElementsSeperator As String = ";"
    Private Const PropertiesSeperator As String = ","
    Private Const PropertySeperator As String = ":"

    ''' <summary>
    ''' A set point page's menu ID is this prefix plus its Command parameter, so Command 37 gives
    ''' menu 100037; the page element rows under that ID describe the set point page.
    ''' </summary>
    Private Const SetPointMenuIDPPrefix As Integer = 100000
    ''' <summary>
    ''' In these templates {0} is a column name. An empty cell means the row applies to any
    ''' controller; otherwise the cell must contain the wanted name. In the feed-restricted form AND
    ''' binds tighter than OR, so a non-empty cell must contain both {1} and {2}.
    ''' </summary>
    Public Const SELECT_MENU_FAMILYTYPE As String = "{0} = '' OR {0} LIKE '%{1}%'"
    Public Const SELECT_MENU_VENTILATIONTYPE As String = "{0} = '' OR {0} LIKE '%{1}%'"
    Public Const SELECT_MENU_VENTILATIONTYPE_FEED_RESTRICTED As String = "{0} = '' OR {0} LIKE '%{1}%' AND {0} LIKE '%{2}%'"
    ''' <summary>
    ''' A non-empty LevelControl cell must equal one of three names exactly; LIKE is not used here.
    ''' </summary>
    Public Const SELECT_MENU_LEVELCONTROL As String = "{0} = '' OR {0} = '{1}' OR {0} = '{2}' OR {0} = '{3}'"
    ''' <summary>
    ''' Key used for a set point page when its element has no ID parameter, so a menu can hold only
    ''' one such page.
    ''' </summary>
    Public Const MENU_ID_NONE As String = "NONE"

    ''' <summary>
    ''' The set point element parameter that supplies both the set point menu number and the
    ''' command.
    ''' </summary>
    Private Const SetPointMenuIDPropName As String = "Command"

    ''' <summary>
    ''' Main menu rows have ParentID '0', and the root cMenu is created with this ID.
    ''' </summary>
    Private Const MAIN_MENU_ID As Integer = 0
    ''' <summary>
    ''' Marks an open upper version bound in the tables grid metadata; it does the job that -1 does
    ''' in the menu list version filter.
    ''' </summary>
    Private Const DEFAULT_TO_MEMVERSION As Integer = -999

    ''' <summary>
    ''' Metadata files are named ControllerTypeName_suffix inside the metadata folder, using these
    ''' suffixes.
    ''' </summary>
    Private Const FILE_MDT_MENULIST As String = "MenuList.json"
    Private Const FILE_MDT_PAGEELEMENTS As String = "MenuPageElements.json"
    Private Const FILE_MDT_TABLESGRID As String = "TablesGridsMetadata.json"
    Private Const FILE_MDT_DYNAMICLISTS As String = "DynamicLists.json"

#End Region

    Private Enum enumNaturanVentilation
        NaturalVentilation_No
        NaturalVentilation_Yes
    End Enum
    Private Enum enumFeedByQuantityControlMode
        FeedByQuantity_No
        FeedByQuantity_Yes
    End Enum

    ''' <summary>
    ''' Menu list JSON columns in their expected order. Menu rows are also read by position, for
    ''' example index 13 for CommandID and 25 for IsSendToAll, so the file's column order must match
    ''' this enum.
    ''' </summary>
    Private Enum eMenuListTableColumns
        MenuID
        ParentID
        OrderID
        DisplayText
        ControllerFamilyType
        VentilationType
        LevelControl
        FromMajorVer
        ToMajorVer
        FromMinorVer
        ToMinorVer
        FromMemoryVer
        ToMemoryVer
        CommandID
        CommandName
        CSS
        Icon
        URL
        CacheAvailability
        CacheAtSystemStart
        AffectedMenus
        DependentTable
        IsHistoryTable
        IsBackToMainScreenAfterSPSave
        TableRefreshRate
        IsSendToAll
    End Enum

    ''' <summary>
    ''' Page element columns; AttributeName (11) and AttributeValue (12) are also read by position
    ''' in several methods.
    ''' </summary>
    Private Enum eMenuPageElementsTableColumns
        MenuID
        DisplayText
        ControllerFamilyType
        VentilationType
        LevelControl
        FromMajorVer
        ToMajorVer
        FromMinorVer
        ToMinorVer
        FromMemoryVer
        ToMemoryVer
        AttributeName
        AttributeValue
        Comments
    End Enum

    ''' <summary>
    ''' Dynamic lists are filtered on the version, family and ventilation columns, and only
    ''' ListName, Key and Value reach the menu.
    ''' </summary>
    Private Enum eDynamicListsTableColumns
        ListName
        ControllerFamilyType
        VentilationType
        LevelControl
        FromMajorVer
        ToMajorVer
        FromMinorVer
        ToMinorVer
        FromMemoryVer
        ToMemoryVer
        Key
        Value
    End Enum

    ''' <summary>
    ''' Sort keys applied to the tables grid metadata after filtering.
    ''' </summary>
    Private Enum eTablesGridsMetadataColumns
        CommandName
        VisibleIndex
    End Enum

    ''' <summary>
    ''' Filter for the tables grid metadata: {0} is the ventilation type, {1} the family, {2} to {4}
    ''' the memory, major and minor versions, and {5} the open-bound marker. Each version part needs
    ''' From &lt;= version and either To &gt;= version or To = -999. With major 8, a row with
    ''' FromMajorVer 7 and ToMajorVer -999 passes; one with ToMajorVer 7 does not. There is no
    ''' empty-cell wildcard here.
    ''' </summary>
    Protected Const TABLES_GRID_MDT_SELECT_QUERY As String = "VentilationMode LIKE '%{0}%' AND ControllerType LIKE '%{1}%' AND " _
                                                             & "((FromMemoryVer <= {2} AND (ToMemoryVer >= {2} OR ToMemoryVer = {5})) AND " _
                                                             & "(FromMajorVer <= {3} AND (ToMajorVer >= {3} OR ToMajorVer = {5})) AND " _
                                                             & "(FromMinorVer <= {4} AND (ToMinorVer >= {4} OR ToMinorVer = {5})))"

    ''' <summary>
    ''' Same as the query above, except that VentilationMode must also contain the feed type name
    ''' passed as {6}.
    ''' </summary>
    Protected Const TABLES_GRID_MDT_SELECT_QUERY_FEED_RESTRICTED As String = "(VentilationMode LIKE '%{0}%' AND VentilationMode LIKE '%{6}%') AND ControllerType LIKE '%{1}%' AND " _
                                                             & "((FromMemoryVer <= {2} AND (ToMemoryVer >= {2} OR ToMemoryVer = {5})) AND " _
                                                             & "(FromMajorVer <= {3} AND (ToMajorVer >= {3} OR ToMajorVer = {5})) AND " _
                                                             & "(FromMinorVer <= {4} AND (ToMinorVer >= {4} OR ToMinorVer = {5})))"


    ''' <summary>
    ''' Variant without ControllerType: {0} is the ventilation type, {1} to {3} the memory, major
    ''' and minor versions, and {4} the open-bound marker.
    ''' </summary>
    Protected Const TABLES_GRID_MDT_SELECT_QUERY_LAYERS As String = "VentilationMode LIKE '%{0}%' AND " _
                                                             & " ((FromMemoryVer <= {1} AND (ToMemoryVer >= {1} OR ToMemoryVer = {4})) AND " _
                                                             & "(FromMajorVer <= {2} AND (ToMajorVer >= {2} OR ToMajorVer = {4})) AND " _
                                                             & "(FromMinorVer <= {3} AND (ToMinorVer >= {3} OR ToMinorVer = {4})))"


    ''' <summary>
    ''' Does nothing when MetadataFileFolder is Nothing, and stops after logging if any of the four
    ''' JSON files is missing, leaving the exports empty. Otherwise it filters the menu list, loads
    ''' the dynamic lists and builds the tree. It then switches m_dtWorkingTable to page elements
    ''' for dependent tables, extension boxes and page content. Last it loads the tables grid
    ''' metadata and, for DataLoadingType.XMLFile, overlays the XML file. DeviceGroupsDictionary is
    ''' filled only on that XML path.
    ''' </summary>
    Public Sub New(ByVal RealControllerType As ControllerType, _
                  ByVal ControllerMemoryVersion As Integer, _
                   ByVal ControllerMajorVersion As Integer, _
                   ByVal ControllerMinorVersion As Integer, _
                   ByVal LevelControl As LevelControl, _
                   ByVal MetadataFileFolder As DirectoryInfo, _
                   ByVal ControllerTypeName As String, _
                   ByVal ControllerMetadataType As DataLoadingType, ByRef DeviceGroupsDictionary As Dictionary(Of Integer, Dictionary(Of Integer, String)), _
                   ByRef IsRSW2Type As Byte, _
                   Optional ByVal DesignHolder As DesignSpecificationsHolder = Nothing, _
                   Optional IsTableDisplay As Func(Of String, String) = Nothing, _
                   Optional BoxesNumber As Func(Of Dictionary(Of Integer, String)) = Nothing, _
                   Optional IsFeedByQuantity As Boolean = False, _
                   Optional ByVal IsNaturalVentilation As NaturalVent = Nothing, _
                   Optional ByVal objConfigurator As clsControllerConfiguratorManager = Nothing, _
                   Optional ByVal IsRestictedFeed As Boolean = False)

        If MetadataFileFolder IsNot Nothing Then

            ' Adds a trailing separator so the file names below can be built by plain
            ' concatenation: folder Meta and type X give Meta, a separator, then X_MenuList.json.
            If MetadataFileFolder.FullName.Last <> Path.DirectorySeparatorChar Then
                MetadataFileFolder = New DirectoryInfo(MetadataFileFolder.FullName & Path.DirectorySeparatorChar)
            End If

            m_objConfigurator = objConfigurator

            m_enumMDTType = ControllerMetadataType
            ' Stored before SetControllerFamilyType and SetVentilationType, which read it for
            ' DemoRTC.
            m_designHolder = DesignHolder

            m_strMenuFile = String.Format("{0}{1}_{2}", MetadataFileFolder.FullName, ControllerTypeName, FILE_MDT_MENULIST)
            m_strPageElementsFile = String.Format("{0}{1}_{2}", MetadataFileFolder.FullName, ControllerTypeName, FILE_MDT_PAGEELEMENTS)
            m_strMDTFile = String.Format("{0}{1}_{2}", MetadataFileFolder.FullName, ControllerTypeName, FILE_MDT_TABLESGRID)
            m_strDynamicListsFile = String.Format("{0}{1}_{2}", MetadataFileFolder.FullName, ControllerTypeName, FILE_MDT_DYNAMICLISTS)
            ' The XML path comes from the configured metadata location and the numeric controller
            ' type; for example, type value 5 gives _T5_.xml in that folder.
            m_strXMLFile = String.Format("{0}\_T{1}_.xml", config_set.global_set.ControllersMetadataLocation, CInt(RealControllerType))

            ' Each missing file ends construction after logging; CreatingMenuLayoutSucceded still
            ' reports True in that case.
            If Not IO.File.Exists(m_strMenuFile) Then
                WriteErrorToFile("MenuParser", "New", 0, 0, String.Format("Metadata file ""{0}"" was not found.", m_strMenuFile))
                Exit Sub
            End If

            If Not IO.File.Exists(m_strPageElementsFile) Then
                WriteErrorToFile("MenuParser", "New", 0, 0, String.Format("Metadata file ""{0}"" was not found.", m_strPageElementsFile))
                Exit Sub
            End If

            If Not IO.File.Exists(m_strMDTFile) Then
                WriteErrorToFile("MenuParser", "New", 0, 0, String.Format("Metadata file ""{0}"" was not found.", m_strMDTFile))
                Exit Sub
            End If

            If Not IO.File.Exists(m_strDynamicListsFile) Then
                WriteErrorToFile("MenuParser", "New", 0, 0, String.Format("Metadata file ""{0}"" was not found.", m_strDynamicListsFile))
                Exit Sub
            End If

            m_boolIsRestrictedFeed = IsRestictedFeed

            m_enumLevelControl = LevelControl
            m_intControllerMemoryVersion = ControllerMemoryVersion
            m_intControllerMajorVersion = ControllerMajorVersion
            m_intControllerMinorVersion = ControllerMinorVersion

            m_boolIsFeedByQuantity = IsFeedByQuantity
            m_enumIsNaturalVentilation = IsNaturalVentilation
            ' Must be set before SetVentilationType, which picks the RSW2 ventilation type from
            ' it; the versions set above are read there as well.
            m_enumRSW2Type = CType(IsRSW2Type, RSW2_TYPES)

            SetControllerFamilyType(RealControllerType)
            SetVentilationType(RealControllerType)

            Me.IsTblDisplay = IsTableDisplay
            Me.BoxesNumber = BoxesNumber

            ' The menu list must be loaded and filtered before BuildTheMenuLayout, which reads
            ' m_dtWorkingTable as a menu list.
            LoadControllerLayoutFromFileToDataTable()
            GetMenusThatSupportByController()

            ' Load dynamic lists and convert them to the DynamicLists table
            LoadDynamicListsTableFromFileToDatatable()
            ' Load generic menu layout using the relevant dynamic lists
            BuildTheMenuLayout()

            ' Load pages elements from file
            LoadMenuPagesElementsFromFileToDatatable()
            ' From here on m_dtWorkingTable holds page elements. Dependent tables and extension
            ' boxes rewrite page element rows, so both run before LoadPageElementsFromFile copies
            ' those rows into the pages.
            LoadDependentTables()
            If BoxesNumber IsNot Nothing Then CheckExtensionBox()
            LoadPageElementsFromFile()

            ' Load controller MDT from file
            LoadMDTFromFileToDataTable()
            ' The XML overlay edits rows of the metadata table loaded just above, so it must come
            ' after that load.
            If m_enumMDTType = DataLoadingType.XMLFile Then LoadMDTFromXMLFileToDataTable(DeviceGroupsDictionary)

            WriteLoggerFile("MenuParser", "New", 0, 0, "PARSING MENU FILE FINISHED ", 0, True, False, "", False, True, "", False)
        End If


    End Sub

    Public ReadOnly Property CreatingMenuLayoutSucceded() As Boolean
        Get
            Return m_boolCreatingMenuLayoutSucceded
        End Get
    End Property

    ''' <summary>
    ''' Tables grid metadata after filtering and sorting. It stays Nothing when loading fails or no
    ''' row matches, unless a caller sets it.
    ''' </summary>
    Public Property MetaData() As DataTable
        Get
            Return m_mdtDataTable
        End Get
        Set(ByVal value As DataTable)
            m_mdtDataTable = value
        End Set
    End Property

    Public ReadOnly Property ControllerFamilyType() As ControllerTypeFamily
        Get
            Return m_enumControllerFamilyType
        End Get
    End Property

    ''' <summary>
    ''' Returns the root menu built by BuildTheMenuLayout, or Nothing if construction stopped before
    ''' that point.
    ''' </summary>
    Public Function ExportMenu() As clsMenuItem
        Return m_objMenu
    End Function

    ''' <summary>
    ''' Returns the dictionary itself, not a copy; it holds both the sub menu definitions and the
    ''' set point definitions.
    ''' </summary>
    Friend Function ExportClassesDefinition() As Dictionary(Of Integer, clsMenuObjects)
        Return m_listMenuTablesDefinition
    End Function

    ''' <summary>
    ''' Maps the concrete controller type to the family used in every family filter. Unlisted types
    ''' fall back to RTC_Breeder, and DemoRTC requires a design holder.
    ''' </summary>
    Private Sub SetControllerFamilyType(ByVal RealControllerType As ControllerType)

        Select Case RealControllerType
            Case ControllerType.BinController, ControllerType.Ckn, ControllerType.Chn
                m_enumControllerFamilyType = ControllerTypeFamily.PRO_BIN

            Case ControllerType.Nest, ControllerType.ProBroilerLayers, ControllerType.ProBroilerLayersMax, ControllerType.ProBroilerDC
                m_enumControllerFamilyType = ControllerTypeFamily.RTC_Broiler

            Case ControllerType.MultiStageCKN, ControllerType.MultiStageCKN_Max
                m_enumControllerFamilyType = ControllerTypeFamily.PRO_Stages

            Case ControllerType.DemoRTC
                m_enumControllerFamilyType = m_designHolder.ControllerTypeFamily

            Case ControllerType.Brd, ControllerType.ADAC
                m_enumControllerFamilyType = ControllerTypeFamily.RTC_Broiler

            Case ControllerType.Breeder, ControllerType.ADAC_Breeder
                m_enumControllerFamilyType = ControllerTypeFamily.RTC_Breeder

            Case ControllerType.Layer, ControllerType.ADAC_Layer, ControllerType.CknDC, ControllerType.TomDC
                m_enumControllerFamilyType = ControllerTypeFamily.PRO_BIN

            Case ControllerType.FCSC, ControllerType.FCSC_Plus
                m_enumControllerFamilyType = ControllerTypeFamily.FCSC

            Case ControllerType.DEMO_MULTI_STAGE
                m_enumControllerFamilyType = ControllerTypeFamily.DEMO_MULTI_STAGE

            Case ControllerType.RSW2
                m_enumControllerFamilyType = ControllerTypeFamily.RSW2

            Case ControllerType.POW
                m_enumControllerFamilyType = ControllerTypeFamily.POW

            Case ControllerType.PNL_CTRL
                m_enumControllerFamilyType = ControllerTypeFamily.PNL_CTRL

            Case Else
                m_enumControllerFamilyType = ControllerTypeFamily.RTC_Breeder
        End Select

    End Sub

    ''' <summary>
    ''' Chooses the ventilation type from the controller type and, for some types, from the major
    ''' version or the RSW2 subtype. A Brd at major 8 gets Obviously_FanCurve; at major 7 it gets
    ''' Obviously. Types not listed here, and RSW2 subtypes other than the three shown, leave
    ''' m_enumVentType at its default value.
    ''' </summary>
    Private Sub SetVentilationType(ByVal ControllerType As ControllerType)

        Select Case ControllerType
            Case ControllerType.Layer, ControllerType.Breeder, ControllerType.Brd
                If m_intControllerMajorVersion >= 8 Then
                    m_enumVentType = eVentType.Obviously_FanCurve
                Else
                    m_enumVentType = eVentType.Obviously
                End If
            Case ControllerType.RSW2
                Select Case m_enumRSW2Type
                    Case RSW2_TYPES.Standard
                        m_enumVentType = eVentType.RSW2
                    Case RSW2_TYPES.Plus
                        m_enumVentType = eVentType.RSW2
                    Case RSW2_TYPES.Tunnel
                        m_enumVentType = eVentType.RSW2_Tunnel
                End Select
            Case ControllerType.ADAC, ControllerType.ADAC_Breeder, ControllerType.ADAC_Layer
                If m_intControllerMajorVersion >= 8 Then
                    m_enumVentType = eVentType.Tunnel_FanCurve
                Else
                    m_enumVentType = eVentType.Tunnel
                End If
            Case ControllerType.ProLayers, ControllerType.ProBroilerLayers, ControllerType.MultiStageCKN_Max, ControllerType.ProLayersPlus, ControllerType.ProLayersMax, ControllerType.ProBroilerLayersMax, ControllerType.Chn
                m_enumVentType = eVentType.Layers
            Case ControllerType.Pro, ControllerType.Nest, ControllerType.MultiStageCKN, ControllerType.ProPlus, ControllerType.ProMax, ControllerType.Ckn, ControllerType.ProBroilerDC, ControllerType.CknDC
                m_enumVentType = eVentType.RSW
            Case ControllerType.WSC, ControllerType.WSC_Max
                m_enumVentType = eVentType.Step
            Case ControllerType.DemoRTC
                m_enumVentType = m_designHolder.VentilationType
            Case ControllerType.POW
                m_enumVentType = eVentType.POWER
            Case ControllerType.PNL_CTRL
                m_enumVentType = eVentType.PanelVentilation
        End Select

    End Sub

    ''' <summary>
    ''' Deserializes the menu list JSON into a DataTable and adds an ID column filled with 1, 2, 3
    ''' and so on in file row order, which the filters use as their sort key. The column is created
    ''' without a type, so it holds text. A JSON error is swallowed and leaves a table with only the
    ''' ID column.
    ''' </summary>
    Private Sub LoadControllerLayoutFromFileToDataTable()
        Dim objTable As DataTable

        Try
            m_dtWorkingTable = New DataTable("Menu")
            Dim idc As System.Data.DataColumn

            If Not File.Exists(m_strMenuFile) Then
                WriteErrorToFile("MenuParser", "LoadMDTFromFileToDataTable", 0, 0, "File " + m_strMenuFile + " is missing!!!")
                Exit Sub
            End If

            objTable = New DataTable
            Using objFile As New StreamReader(m_strMenuFile)

                Try
                    objTable = JsonConvert.DeserializeObject(Of DataTable)(objFile.ReadToEnd)
                Catch ex As Exception

                End Try

            End Using

            idc = New System.Data.DataColumn("ID")

            objTable.Columns.Add(idc)

            For intI As Integer = 0 To objTable.Rows.Count - 1

                objTable.Rows(intI)("ID") = intI + 1
            Next

            m_dtWorkingTable = objTable
        Catch excError As Exception
            WriteErrorToFile("MenuParser", "LoadControllerLayoutFromFileToDataTable", 0, 0, excError.ToString)
            m_boolCreatingMenuLayoutSucceded = False
        End Try

    End Sub

    ''' <summary>
    ''' Reads one version field from a split definition row. An empty field is logged and returned
    ''' as -1, the open-bound marker of the menu version filter. Other text is converted to Int16,
    ''' so non-numeric text or values outside -32768..32767 throw.
    ''' </summary>
    Private Function GetMajorFrom(ByVal MenuDefinitionParts As List(Of String), ByVal MenuDefinitionRow As String, ByVal FromMajVerIndex As Integer) As Integer
        If MenuDefinitionParts(FromMajVerIndex) = "" Then
            WriteErrorToFile("MenuParser", "GetMajorFrom", 0, 0, String.Format("In row:{0} the From Major Part is Missing", MenuDefinitionRow))
            GetMajorFrom = -1
        Else
            GetMajorFrom = CType((MenuDefinitionParts(FromMajVerIndex)), Int16)
        End If
    End Function

    ''' <summary>
    ''' Same rule for the To Major field; an empty field gives -1.
    ''' </summary>
    Private Function GetMajorTo(ByVal MenuDefinitionParts As List(Of String), ByVal MenuDefinitionRow As String, ByVal ToMajVerIndex As Integer) As Integer
        If MenuDefinitionParts(ToMajVerIndex) = "" Then
            WriteErrorToFile("MenuParser", "GetMajorFrom", 0, 0, String.Format("In row:{0} the To Major Part is Missing", MenuDefinitionRow))
            GetMajorTo = -1
        Else
            GetMajorTo = CType((MenuDefinitionParts(ToMajVerIndex)), Int16)

        End If
    End Function

    ''' <summary>
    ''' Same rule for the From Minor field.
    ''' </summary>
    Private Function GetMinorFrom(ByVal MenuDefinitionParts As List(Of String), ByVal MenuDefinitionRow As String, ByVal FromMinorVerIndex As Integer) As Integer
        If MenuDefinitionParts(FromMinorVerIndex) = "" Then
            WriteErrorToFile("MenuParser", "GetMajorFrom", 0, 0, String.Format("In row:{0} the From Minor Part is Missing", MenuDefinitionRow))
            GetMinorFrom = -1
        Else
            GetMinorFrom = CType((MenuDefinitionParts(FromMinorVerIndex)), Int16)
        End If
    End Function

    ''' <summary>
    ''' Same rule for the To Minor field.
    ''' </summary>
    Private Function GetMinorTo(ByVal MenuDefinitionParts As List(Of String), ByVal MenuDefinitionRow As String, ByVal ToMinorVerIndex As Integer) As Integer
        If MenuDefinitionParts(ToMinorVerIndex) = "" Then
            WriteErrorToFile("MenuParser", "GetMajorFrom", 0, 0, String.Format("In row:{0} the To Minor Part is Missing", MenuDefinitionRow))
            GetMinorTo = -1
        Else
            GetMinorTo = CType((MenuDefinitionParts(ToMinorVerIndex)), Int16)

        End If

    End Function

    ''' <summary>
    ''' Same rule for the From Memory field.
    ''' </summary>
    Private Function GetMemrFrom(ByVal MenuDefinitionParts As List(Of String), ByVal MenuDefinitionRow As String, ByVal FromMemVerIndex As Integer) As Integer
        If MenuDefinitionParts(FromMemVerIndex) = "" Then
            WriteErrorToFile("MenuParser", "GetMajorFrom", 0, 0, String.Format("In row:{0} the From Memory Ver Part is Missing", MenuDefinitionRow))
            GetMemrFrom = -1
        Else
            GetMemrFrom = CType((MenuDefinitionParts(FromMemVerIndex)), Int16)

        End If
    End Function

    ''' <summary>
    ''' Same rule for the To Memory field.
    ''' </summary>
    Private Function GetMemTo(ByVal MenuDefinitionParts As List(Of String), ByVal MenuDefinitionRow As String, ByVal ToMemVerIndex As Integer) As Integer
        If MenuDefinitionParts(ToMemVerIndex) = "" Then
            WriteErrorToFile("MenuParser", "GetMajorFrom", 0, 0, String.Format("In row:{0} the To Memory Ver Part is Missing", MenuDefinitionRow))
            GetMemTo = -1
        Else
            GetMemTo = CType((MenuDefinitionParts(ToMemVerIndex)), Int16)

        End If
    End Function

    ''' <summary>
    ''' Narrows m_dtWorkingTable in four passes. Each pass replaces the table with the rows that
    ''' survive, or empties it, so a pass that matches nothing leaves no rows for the passes after
    ''' it.
    ''' </summary>
    Private Sub GetMenusThatSupportByController()
        ' Get the menus that Support the controller
        ' GetSupportByControllerFamilyType - Get the menus that the Controller Family Type Supported
        GetSupportByControllerFamilyType(m_dtWorkingTable)
        ' GetSupportByControllerVentilationType - Get the menus that the Controller Ventilation Type Supported
        GetSupportByControllerVentilationType(m_dtWorkingTable)
        ' GetSupportLevelControl - Get the menus for Level Control Supported
        GetSupportByControllerLevelControl(m_dtWorkingTable)
        ' GetSupportByControllerVersion - Get the menus for the version of the Controller 
        GetSupportByControllerVersion(m_dtWorkingTable)
    End Sub

    ''' <summary>
    ''' When nothing matches, the query is logged and the table is cleared. Because dt is ByRef, the
    ''' caller's field itself receives the new table. For family RTC_Broiler the query is
    ''' ControllerFamilyType = '' OR ControllerFamilyType LIKE '%RTC_Broiler%'.
    ''' </summary>
    Private Sub GetSupportByControllerFamilyType(ByRef dt As DataTable)
        Const SELECT_MENU_FAMILYTYPE As String = "{0} = '' OR {0} LIKE '%{1}%'"
        Dim strSelectMenuFamilyTypeQuery As String

        ' Get the rows of the  Menu by Family Type
        Try

            Dim strControllerFamilTypeColumn As String = eMenuListTableColumns.ControllerFamilyType.ToString()

            strSelectMenuFamilyTypeQuery = String.Format(SELECT_MENU_FAMILYTYPE, strControllerFamilTypeColumn, Me.m_enumControllerFamilyType)
            m_listQueryResultRows = dt.Select(strSelectMenuFamilyTypeQuery, "ID asc")

            If m_listQueryResultRows.Count() = 0 Then
                dt.Clear()
                WriteErrorToFile("MenuParser", "GetSupportByControllerFamilyType", 0, 0, String.Format("Empty data table after select with query {0}", strSelectMenuFamilyTypeQuery))
            Else
                dt = m_listQueryResultRows.CopyToDataTable
            End If

        Catch excError As Exception

            WriteErrorToFile("MenuParser", "GetMenusSupportByControllerFamilyType", 0, 0, excError.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' For the RTC_Broiler family, a non-empty VentilationType cell must contain both the
    ''' ventilation type and the feed type name (Restricted_Feed or Regular_Feed); other families
    ''' need only the ventilation type. Empty cells always pass.
    ''' </summary>
    Private Sub GetSupportByControllerVentilationType(ByRef dt As DataTable)
        ' 2012-08-06 This sub will get the menus according to the device Ventilation Type
        Dim strSelectMenuVentilationTypeQuery As String

        ' Get the rows of the  Menu by Ventilation Type
        Try

            Dim strControllerVentilationTypeColumn As String = eMenuListTableColumns.VentilationType.ToString()

            If m_enumControllerFamilyType = ControllerTypeFamily.RTC_Broiler Then
                Dim eFeedRestrict As eRestrictedFeedType
                If m_boolIsRestrictedFeed = True Then
                    eFeedRestrict = eRestrictedFeedType.Restricted_Feed
                Else
                    eFeedRestrict = eRestrictedFeedType.Regular_Feed
                End If
                strSelectMenuVentilationTypeQuery = String.Format(SELECT_MENU_VENTILATIONTYPE_FEED_RESTRICTED, strControllerVentilationTypeColumn, Me.m_enumVentType, eFeedRestrict.ToString)
            Else
                strSelectMenuVentilationTypeQuery = String.Format(SELECT_MENU_VENTILATIONTYPE, strControllerVentilationTypeColumn, Me.m_enumVentType)

            End If
            m_listQueryResultRows = dt.Select(strSelectMenuVentilationTypeQuery, "ID asc")

            If m_listQueryResultRows.Count() = 0 Then
                dt.Clear()
                WriteErrorToFile("MenuParser", "GetSupportByControllerVentilationType", 0, 0, String.Format("Empty data table after select with query {0}", strSelectMenuVentilationTypeQuery))
            Else
                dt = m_listQueryResultRows.CopyToDataTable
            End If

        Catch excError As Exception
            WriteErrorToFile("MenuParser", "GetSupportByControllerVentilationType", 0, 0, excError.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Applied only to the menu list. A non-empty LevelControl cell passes only on an exact match
    ''' with the level control name, the FeedByQuantity_Yes/No word or the NaturalVentilation_Yes/No
    ''' word. Unlike the other passes, this one does not sort its result by ID.
    ''' </summary>
    Private Sub GetSupportByControllerLevelControl(ByRef dt As DataTable)
        ' 2012-08-06 This sub will get the menus according to the device Level Control Type
        Const SELECT_MENU_LEVELCONTROL As String = "{0} = '' OR {0} = '{1}' OR {0} = '{2}' OR {0} = '{3}'"
        Dim strSelectMenuLevelControlQuery As String
        Dim strFeedByQuantity As String
        Dim strNaturalVent As String

        ' Get the rows of the  Menu by Level Control
        Try
            strFeedByQuantity = IIf(m_boolIsFeedByQuantity, clsControllerLayoutParser.enumFeedByQuantityControlMode.FeedByQuantity_Yes.ToString, clsControllerLayoutParser.enumFeedByQuantityControlMode.FeedByQuantity_No.ToString)
            ' Both Vacuum and Exhaust count as natural ventilation here.
            strNaturalVent = IIf((m_enumIsNaturalVentilation = NaturalVent.Vacuum Or m_enumIsNaturalVentilation = NaturalVent.Exhaust), clsControllerLayoutParser.enumNaturanVentilation.NaturalVentilation_Yes.ToString, clsControllerLayoutParser.enumNaturanVentilation.NaturalVentilation_No.ToString)
            strSelectMenuLevelControlQuery = String.Format(SELECT_MENU_LEVELCONTROL, eMenuListTableColumns.LevelControl.ToString, m_enumLevelControl, strFeedByQuantity, strNaturalVent)
            m_listQueryResultRows = dt.Select(strSelectMenuLevelControlQuery)

            If m_listQueryResultRows.Count() = 0 Then
                dt.Clear()
                WriteErrorToFile("MenuParser", "GetSupportByControllerLevelControl", 0, 0, String.Format("Empty data table after select with query {0}", strSelectMenuLevelControlQuery))
            Else
                dt = m_listQueryResultRows.CopyToDataTable
            End If

        Catch excError As Exception
            WriteErrorToFile("MenuParser", "GetSupportByControllerLevelControl", 0, 0, excError.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Major, minor and memory versions are each checked on their own: From &lt;= version, and To
    ''' &gt;= version or To = -1 for no upper bound. With major 8, minor 2 and memory 30, a row with
    ''' ranges 7..-1, 0..5 and 20..40 stays, while the same row with ToMinorVer 1 is dropped. This
    ''' pass serves the menu list, the dynamic lists and the page elements.
    ''' </summary>
    Private Sub GetSupportByControllerVersion(ByRef dt As DataTable)
        Dim strSelectByControllerVersionQuery As String
        Dim strFromMajColumn As String
        Dim strToMajColumn As String
        Dim strFromMemColumn As String
        Dim strToMemColumn As String
        Dim strFromMinColumn As String
        Dim strToMinColumn As String

        strFromMajColumn = eMenuListTableColumns.FromMajorVer.ToString
        strToMajColumn = eMenuListTableColumns.ToMajorVer.ToString
        strFromMemColumn = eMenuListTableColumns.FromMemoryVer.ToString
        strToMemColumn = eMenuListTableColumns.ToMemoryVer.ToString
        strFromMinColumn = eMenuListTableColumns.FromMinorVer.ToString
        strToMinColumn = eMenuListTableColumns.ToMinorVer.ToString


        ' Must remove from the working table all rows that has major version greater than requested
        strSelectByControllerVersionQuery = String.Format("(({0} <= {1}) AND (({2} >= {3}) OR ({4} = -1))) " & vbCrLf &
                            "                                AND (({5} <= {6}) AND (({7} >= {8}) OR ({9} = -1)))" & vbCrLf &
                            "                                AND (({10} <= {11}) AND (({12} >= {13}) Or ({14} = -1)))",
                    strFromMajColumn, m_intControllerMajorVersion, strToMajColumn, _
                    m_intControllerMajorVersion, strToMajColumn, strFromMinColumn, m_intControllerMinorVersion, strToMinColumn, m_intControllerMinorVersion, _
                    strToMinColumn, strFromMemColumn, m_intControllerMemoryVersion, strToMemColumn, m_intControllerMemoryVersion, strToMemColumn)


        Try

            m_listQueryResultRows = dt.Select(strSelectByControllerVersionQuery, "ID asc")
            If m_listQueryResultRows.Count() = 0 Then
                WriteErrorToFile("MenuParser", "GetSupportByControllerVersion", 0, 0, String.Format("Empty data table after select with query {0} Table {1}", strSelectByControllerVersionQuery, dt.TableName))

                '20170528 TD 563220
                dt.Clear()

            Else
                dt = m_listQueryResultRows.CopyToDataTable
            End If

        Catch excError As Exception
            WriteErrorToFile("MenuParser", "GetSupportByControllerVersion", 0, 0, excError.ToString)

        End Try
    End Sub

#Region "Load Meta Data Table"

    ''' <summary>
    ''' Overlays the XML controller file on m_mdtDataTable and fills DeviceGroupsDictionary. Tables
    ''' whose Property element has empty text are matched to metadata rows by CommandName and
    ''' CommandID, and each XML row updates the metadata row whose FieldName is the command name, an
    ''' underscore and the row name. Then each IOTypes member adds an empty group dictionary keyed
    ''' by its value, and each GroupID enum adds its members to the dictionary of the IOType named
    ''' by its Type attribute.
    ''' </summary>
    Private Sub LoadMDTFromXMLFileToDataTable(ByRef DeviceGroupsDictionary As Dictionary(Of Integer, Dictionary(Of Integer, String)))
        Try
            Dim strCommandName As String
            Dim strCommandID As String

            Dim x As XElement
            Dim s As String
            Dim q As IEnumerable(Of XElement)
            Dim test As XElement
            Dim members As XElement
            Dim enumckDic As Dictionary(Of String, Integer)
            Dim listUnitTypes As List(Of XElement)
            Dim listDeviceGroups As List(Of XElement)

            If Not File.Exists(m_strXMLFile) Then
                WriteErrorToFile("MenuParser", "LoadDynamicListsTableFromFileToDatatable", 0, 0, "File " + m_strXMLFile + " is missing!!!")
                Exit Sub
            End If

            x = XElement.Load(m_strXMLFile)
            ' Only tables whose Property element text equals this empty string are processed.
            s = String.Empty
            q = From table
                In x.Elements("Table")
                Where s = table.Element("Property").Value
                Select table

            For Each el In q

                ' Converting a missing attribute to String gives Nothing, which String.Format
                ' writes as empty text in the filter below.
                strCommandName = CType(el.Element("Property").Attribute("Name"), String)
                strCommandID = CType(el.Element("Property").Attribute("CommandID"), String)
                Dim arrTankRelatedRows As DataRow() = Me.m_mdtDataTable.Select(String.Format("CommandName = '{0}' AND CommandID = '{1}'", strCommandName, strCommandID))

                For i As Integer = 0 To el.Descendants("Rows").Elements("row").Count - 1
                    ' An error in one XML row is logged and the remaining rows continue; a missing
                    ' MinValue, MaxValue or DefaultValue attribute ends up in this handler.
                    Try
                        test = el.Descendants("Rows").Elements("row")(i)
                        Dim strRowName As String = test.Attribute("Name").Value
                        ' XML rows without a matching metadata row are skipped; command A with row
                        ' B looks for FieldName A_B.
                        Dim dr2 As DataRow = arrTankRelatedRows.FirstOrDefault(Function(r) r.Item("FieldName").ToString() = String.Format("{0}_{1}", strCommandName, strRowName))
                        If dr2 Is Nothing Then
                            Continue For
                        End If

                        dr2.Item("MinValue") = test.Attribute("MinValue").Value
                        dr2.Item("MaxValue") = test.Attribute("MaxValue").Value
                        dr2.Item("DefaultValue") = test.Attribute("DefaultValue").Value

                        Dim intArraySize As Integer = 0
                        ' An array row becomes a template entry: FieldName gets the Template
                        ' suffix and DataType becomes TEMPLATE. A non-numeric ArraySize, or a size
                        ' of 1 or less, leaves the row unchanged.
                        If Integer.TryParse(test.Attribute("ArraySize").Value, intArraySize) Then
                            If intArraySize > 1 Then
                                dr2.Item("FieldName") = String.Format("{0}_{1}Template", strCommandName, strRowName)
                                dr2.Item("DataType") = MDT_DataTypes.TEMPLATE.ToString()
                            End If
                        End If

                        If test.Attribute("UnitType") IsNot Nothing Then
                            dr2.Item("UnitType") = Me.ConvertXMLUnitTypeToMDT(test.Attribute("UnitType").Value)
                        End If

                        dr2.Item("DefaultValue") = test.Attribute("DefaultValue").Value

                    Catch ex As Exception
                        WriteErrorToFile("clsControllerLayoutParser", _
                                         "LoadMDTFromXMLFileToDataTable", 0, 0, String.Format("Couldn't load xml mdt of controller type '{0}'", Me.ControllerFamilyType))
                    End Try


                Next
            Next

            enumckDic = New Dictionary(Of String, Integer)
            listUnitTypes = (From page In x.Elements("Enum") Where page.Attribute("Name").Value = XML_MDT_IOTYPES Select page).ToList
            If listUnitTypes.Count = 0 Then
                WriteErrorToFile("clsControllerLayoutParser", _
                 "LoadMDTFromXMLFileToDataTable", 0, 0, "ATTENTION!!!There is no IOTYPE defined in the metadata file.")
            End If

            For Each members In listUnitTypes.Descendants("Member")
                ' A repeated member name or value throws and ends the whole method through the
                ' outer handler. DeviceGroupsDictionary must already exist and must not hold these
                ' keys yet.
                enumckDic.Add(members.Attribute("Name").Value, CInt(members.Attribute("Value").Value))
                DeviceGroupsDictionary.Add(CInt(members.Attribute("Value").Value), New Dictionary(Of Integer, String))
            Next

            listDeviceGroups = (From page In x.Elements("Enum") Where page.Attribute("Name").Value = XML_MDT_GROUPID Select page).ToList
            If listDeviceGroups.Count = 0 Then
                WriteErrorToFile("clsControllerLayoutParser", _
                 "LoadMDTFromXMLFileToDataTable", 0, 0, "ATTENTION!!!There is no GROUPID defined in the metadata file.")
            End If

            For Each el In listDeviceGroups
                ' The Type attribute must name an IOTypes member loaded above, otherwise the
                ' lookup throws.
                Dim i As Integer = enumckDic(el.Attribute("Type").Value)
                For Each el2 In el.Descendants("Member")
                    DeviceGroupsDictionary(i).Add(CInt(el2.Attribute("Value").Value), el2.Attribute("Name").Value)
                Next
            Next

        Catch ex As Exception
            WriteErrorToFile("clsMenuManager", "LoadMDTFromXMLFileToDataTable", 0, 0, ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Maps a few XML unit type names to metadata unit type names. Any other name yields an empty
    ''' string, which the caller still writes into UnitType.
    ''' </summary>
    Private Function ConvertXMLUnitTypeToMDT(ByVal XMLInfo As String) As String
        Dim strUnitType As String = String.Empty

        Select Case XMLInfo
            Case "DeviceID"
                strUnitType = "UT_DEVICEID"
            Case "DosTime"
                strUnitType = MDT_UnitTypes.CO2_PPM.ToString
            Case "DosDate"
                strUnitType = MDT_UnitTypes.TIME.ToString
            Case "AlarmID"
                strUnitType = MDT_UnitTypes.NONE.ToString
            Case "EventID"
                strUnitType = MDT_UnitTypes.NONE.ToString
        End Select

        Return strUnitType


    End Function

    ''' <summary>
    ''' Loads the tables grid metadata JSON, keeps the rows matching ventilation type, family and
    ''' versions (and the feed type for RTC_Broiler), and sorts them by CommandName and then
    ''' VisibleIndex. On a JSON error, or when no row matches, m_mdtDataTable is left as it was.
    ''' </summary>
    Private Sub LoadMDTFromFileToDataTable()
        Dim objTable As DataTable
        Dim strQuery As String

        Dim q As IEnumerable(Of DataRow)

        Try
            If Not File.Exists(m_strMDTFile) Then
                WriteErrorToFile("MenuParser", "LoadMDTFromFileToDataTable", 0, 0, "File " + m_strMDTFile + " is missing!!!")
                Exit Sub
            End If

            objTable = New DataTable
            Using objFile As New StreamReader(m_strMDTFile)

                Try
                    objTable = JsonConvert.DeserializeObject(Of DataTable)(objFile.ReadToEnd)
                Catch ex As Exception
                    WriteErrorToFile("MenuParser", "LoadMDTFromFileToDataTable", 0, 0, ex.ToString)
                    Exit Sub
                End Try

            End Using

            If Me.ControllerFamilyType = ControllerTypeFamily.RTC_Broiler Then
                Dim eFeedRestrict As eRestrictedFeedType
                If m_boolIsRestrictedFeed = True Then
                    eFeedRestrict = eRestrictedFeedType.Restricted_Feed
                Else
                    eFeedRestrict = eRestrictedFeedType.Regular_Feed
                End If
                strQuery = String.Format(TABLES_GRID_MDT_SELECT_QUERY_FEED_RESTRICTED, Me.m_enumVentType, Me.ControllerFamilyType, Me.m_intControllerMemoryVersion, Me.m_intControllerMajorVersion, Me.m_intControllerMinorVersion, clsControllerLayoutParser.DEFAULT_TO_MEMVERSION, eFeedRestrict.ToString)
            Else
                strQuery = String.Format(TABLES_GRID_MDT_SELECT_QUERY, Me.m_enumVentType, Me.ControllerFamilyType, Me.m_intControllerMemoryVersion, Me.m_intControllerMajorVersion, Me.m_intControllerMinorVersion, clsControllerLayoutParser.DEFAULT_TO_MEMVERSION)
            End If
            q = objTable.Select(strQuery)
            If q IsNot Nothing AndAlso q.Count = 0 Then
                WriteErrorToFile("clsControllerLayoutParser", _
                                 "LoadMDTFromFileToDataTable", 0, 0, String.Format("Failed loading metadata for controller type '{0}' with ventilation mode '{1}' - Rows count after filter is zero.", Me.ControllerFamilyType, Me.m_enumVentType))
            Else
                Me.m_mdtDataTable = q.CopyToDataTable()

                Dim dv As DataView = Me.m_mdtDataTable.DefaultView
                ' Gives the sort text "CommandName,VisibleIndex ASC"; ToTable then copies the rows
                ' in that view order.
                dv.Sort = String.Format("{0},{1} ASC", eTablesGridsMetadataColumns.CommandName, eTablesGridsMetadataColumns.VisibleIndex)
                Me.m_mdtDataTable = dv.ToTable()
            End If

        Catch ex As Exception
            WriteErrorToFile("clsControllerLayoutParser", _
                             "LoadMDTFromFileToDataTable", 0, 0, String.Format("Failed loading metadata for controller type '{0}' with ventilation mode '{1}': {2}", Me.ControllerFamilyType, Me.m_enumVentType, ex.ToString))
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Needs the filtered menu list in m_dtWorkingTable and the dynamic lists already loaded. It
    ''' builds the main menus, then all deeper levels, then keeps the set point definitions. The ID
    ''' list gathered first outlives the menu list and is used later for page loading.
    ''' </summary>
    Private Sub BuildTheMenuLayout()

        ' Get all the menus ID that has parent OR MenuID
        Dim rows_array As DataRow() = m_dtWorkingTable.Select(String.Format("{0} <> '0' AND {1} <> ''", eMenuListTableColumns.ParentID.ToString, eMenuListTableColumns.MenuID.ToString), eMenuListTableColumns.OrderID.ToString)
        ' Column 0 is MenuID; CInt throws on a non-numeric ID.
        m_listIntAllSubMenusIDs = (rows_array.Select(Function(x) CInt(x(0))).Distinct()).ToList

        ' Sort the list so when checking mandatory data we can use less tests
        m_listIntAllSubMenusIDs.Sort()

        ' CreateTheMainMenuStructure into variable of cMenu
        CreateTheMainMenuStructure()
        ' CreateTheMainMenu Sub Items 
        CreateMainMenuSubItems()

        ' Creates SetPoint menus
        CreateMainMenuSetPoints()

    End Sub

    ''' <summary>
    ''' Creates the root menu, attaches the dynamic lists to it, then adds one child for each main
    ''' menu row. Only sub menus get clsMenuObjects definitions; main menus are only added to the
    ''' tree and to m_listMainMenuRow.
    ''' </summary>
    Private Sub CreateTheMainMenuStructure()

        Dim strQuery As String
        Dim arrMenuRow As DataRow
        Dim varDumy As DataRow
        Dim varMenuObjectText As Object

        strQuery = eMenuListTableColumns.ParentID.ToString + " = '" + MAIN_MENU_ID.ToString + "'"
        m_listQueryResultRows = m_dtWorkingTable.Select(strQuery, eMenuListTableColumns.OrderID.ToString)

        If m_listQueryResultRows Is Nothing Then
            WriteErrorToFile("MenuParser", "CreateTheMainMenuStructure", 0, 0, "Failed Creating the main menu")
            m_boolCreatingMenuLayoutSucceded = False
            Exit Sub
        Else
            ' Create the menu classes object
            m_objMenu = New cMenu(0, "MainMenu")

            BuildDynamicListsTable()

            For Each varDumy In m_listQueryResultRows
                Try
                    ' m_listQueryResultRows still holds all main menu rows here, and
                    ' GetMenuByVersion chooses among the rows that share this MenuID; a Nothing
                    ' result skips the item.
                    arrMenuRow = GetMenuByVersion(varDumy(0))
                    If arrMenuRow IsNot Nothing Then
                        varMenuObjectText = arrMenuRow(3)

                        ' Add the main menu to the list
                        m_listMainMenuRow.Add(arrMenuRow)
                        Dim newMenuItem As New cMenu(arrMenuRow(0), varMenuObjectText, 0, "Main Menu")

                        ' Columns are read by position in eMenuListTableColumns order: 2 is
                        ' OrderID, 3 DisplayText, 15 the comma-separated CSS list, 16 Icon and 17
                        ' URL.
                        newMenuItem.lsMenuCss.AddRange(arrMenuRow(15).ToString().Split(","c))
                        newMenuItem.strIconID = arrMenuRow(16)
                        newMenuItem.URL = arrMenuRow(17)
                        newMenuItem.SortOrder = arrMenuRow(2)

                        Dim cacheAvb = arrMenuRow(18)
                        ' An empty CacheAvailability cell means False; any other text goes through
                        ' CBool, so it must be a value CBool accepts.
                        If String.IsNullOrEmpty(cacheAvb) Then
                            newMenuItem.CacheAvailability = False
                        Else
                            newMenuItem.CacheAvailability = CBool(cacheAvb)
                        End If

                        Dim historyisTrue = arrMenuRow(22)
                        Dim menuObjectID = arrMenuRow(13)
                        Dim familyType = arrMenuRow(4)
                        ' A menu is a history table only when its IsHistoryTable cell is filled,
                        ' it has a non-zero CommandID and its family cell names this controller's
                        ' family. A row with an empty family cell therefore never qualifies.
                        If String.IsNullOrEmpty(CStr(historyisTrue)) OrElse String.IsNullOrEmpty(CStr(menuObjectID)) OrElse menuObjectID = 0 OrElse Not familyType.Contains(ControllerFamilyType.ToString) Then
                            newMenuItem.IsHistoryTable = False
                        Else
                            newMenuItem.IsHistoryTable = CBool(historyisTrue)
                        End If

                        ' AffectedMenus is split on ';' with empty parts dropped, so "4;;9;" gives
                        ' 4 and 9.
                        newMenuItem.AffectedMenus = arrMenuRow(20).ToString.Split(m_arrAffectedMenusSeperators, StringSplitOptions.RemoveEmptyEntries)
                        newMenuItem.DependentTable = arrMenuRow(21)

                        newMenuItem.IsBackToMainScreenAfterSPSave = arrMenuRow(23)
                        newMenuItem.TableRefreshRate = arrMenuRow(24)
                        newMenuItem.IsSendToAll = arrMenuRow(25)
                        ' Main menus hang directly under the root item 0.
                        m_objMenu.FindItem(0).AddItem(newMenuItem)
                    End If

                Catch excError As Exception

                    ' A bad row is logged and marks the layout as failed, but the remaining main
                    ' menus are still created.
                    WriteErrorToFile("MenuParser", "CreateTheMainMenuStructure", 0, 0, "Failed Creating main menu item: '" & varDumy(3) & "'" & ControlChars.NewLine & excError.ToString)
                    m_boolCreatingMenuLayoutSucceded = False
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each main menu, its direct children are created in ascending MenuID order; the numeric
    ''' sort overrides the OrderID order of the select. CreateSubMenu recurses from there, and a
    ''' failure is logged before the next main menu continues.
    ''' </summary>
    Private Sub CreateMainMenuSubItems()
        Dim intParentMenuID As Integer = 0
        Dim strParentMenuName As String = String.Empty
        Dim listMenuRows As DataRow()
        For Each varMainMenuRow In m_listMainMenuRow
            Try
                intParentMenuID = varMainMenuRow(0)
                strParentMenuName = varMainMenuRow(3)
                listMenuRows = m_dtWorkingTable.Select(eMenuListTableColumns.ParentID.ToString + " = '" + CStr(intParentMenuID) + "'", eMenuListTableColumns.OrderID.ToString)
                Dim m_listIntAllSubMenuItemsIDs As List(Of Integer) = (listMenuRows.Select(Function(x) CInt(x(0))).Distinct()).ToList
                m_listIntAllSubMenuItemsIDs.Sort()
                For Each i In m_listIntAllSubMenuItemsIDs
                    CreateSubMenu(intParentMenuID, strParentMenuName, i)
                Next

            Catch excError As Exception

                WriteErrorToFile("MenuParser", "CreateMainMenuSubItems", 0, 0, "While creating '" + strParentMenuName + "' sub menu items: " + ControlChars.NewLine + excError.ToString)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Rows with an empty ParentID are set point menu definitions. They are copied now because
    ''' m_dtWorkingTable is replaced by page elements later; with no such rows the copy stays
    ''' Nothing.
    ''' </summary>
    Private Sub CreateMainMenuSetPoints()
        Dim strQuery As String

        strQuery = eMenuListTableColumns.ParentID.ToString + " = '" + "'"
        m_listQueryResultSetPointRows = m_dtWorkingTable.Select(strQuery, eMenuListTableColumns.OrderID.ToString)
        If m_listQueryResultSetPointRows.Count <> 0 Then
            m_dtWorkingSetPointTable = m_listQueryResultSetPointRows.CopyToDataTable
        End If

    End Sub

    ''' <summary>
    ''' Creates one menu item and its clsMenuObjects definition, then recurses into its children. It
    ''' first narrows m_listQueryResultRows to the rows with this MenuID, so GetMenuByVersion can
    ''' choose among their versions. A duplicate MenuID makes the dictionary Add throw; the error is
    ''' logged, and that item and its subtree stay out of the menu.
    ''' </summary>
    Private Sub CreateSubMenu(ByVal ParentMenuID As Integer, ByVal ParentMenuName As String, ByVal SubMenuID As Integer)
        Dim arrMenuString As New List(Of String)

        Try

            WriteLoggerFile("MenuParser", "CreateMainMenuSubItems", 0, 0, "Create the '" + CStr(SubMenuID) + " Menu item", 0, config_set.DebugSet.LogMenuParsingProcess, False, "", False, False, "", False)
            m_listQueryResultRows = m_dtWorkingTable.Select(String.Format("{0} = '{1}'", eMenuListTableColumns.MenuID.ToString, SubMenuID))

            Dim drRow As DataRow

            drRow = GetMenuByVersion(SubMenuID)

            If drRow IsNot Nothing Then

                Dim newSubMenuItem As New cMenu(drRow(0), drRow(3), ParentMenuID, ParentMenuName)

                newSubMenuItem.lsMenuCss.AddRange(drRow(15).ToString().Split(","c))
                newSubMenuItem.strIconID = drRow(16)
                newSubMenuItem.URL = drRow(17)
                newSubMenuItem.SortOrder = drRow(2)

                Dim cacheAvb = drRow(18)
                If String.IsNullOrEmpty(cacheAvb) Then
                    newSubMenuItem.CacheAvailability = False
                Else
                    newSubMenuItem.CacheAvailability = CBool(cacheAvb)
                End If

                Dim historyIsTrue = drRow(22)
                Dim menuObjectID = drRow(13)
                Dim familyType = drRow(4)
                If String.IsNullOrEmpty(CStr(historyIsTrue)) OrElse String.IsNullOrEmpty(CStr(menuObjectID)) OrElse menuObjectID = 0 OrElse Not familyType.Contains(ControllerFamilyType.ToString) Then
                    newSubMenuItem.IsHistoryTable = False
                Else
                    newSubMenuItem.IsHistoryTable = CBool(historyIsTrue)
                End If

                newSubMenuItem.AffectedMenus = drRow(20).ToString.Split(m_arrAffectedMenusSeperators, StringSplitOptions.RemoveEmptyEntries)
                newSubMenuItem.DependentTable = drRow(21)


                ' CommandID may list several numbers separated by commas, and Val turns each one
                ' into a number. "12,15" gives 12 and 15; an empty cell gives a single 0.
                arrMenuString = New List(Of String)(drRow(13).ToString().Split(","c))
                Dim arrMenuDeviceID As New List(Of Integer)
                For Each objString As String In arrMenuString
                    arrMenuDeviceID.Add(CInt(Val(objString)))
                Next

                ' Column 19 (CacheAtSystemStart) goes into the definition through CBool.
                Dim objMenuObjectID = drRow(19)
                Dim isBackToMainScreenAfterSPSave = drRow(23)
                newSubMenuItem.IsBackToMainScreenAfterSPSave = isBackToMainScreenAfterSPSave
                Dim tableRefreshRate = drRow(24)
                newSubMenuItem.TableRefreshRate = tableRefreshRate
                Dim isSendToAll = drRow(25)
                newSubMenuItem.IsSendToAll = isSendToAll


                ' CommandName (column 14) is split on commas into the definition's name list;
                ' LoadDependentTables later reads the class name of the first entry.
                Dim objNewMenuClassesDefinition As New clsMenuObjects(drRow(3), drRow(0), newSubMenuItem.CacheAvailability, CBool(objMenuObjectID), New List(Of String)(drRow(14).ToString().Split(","c)), arrMenuDeviceID, newSubMenuItem.DependentTable, newSubMenuItem.IsHistoryTable, CBool(isBackToMainScreenAfterSPSave), CInt(tableRefreshRate), CBool(isSendToAll))

                m_listMenuTablesDefinition.Add(drRow(0), objNewMenuClassesDefinition)
                m_objMenu.FindItem(ParentMenuID).AddItem(newSubMenuItem)

                ' Children come from the same menu list and are created in ascending ID order.
                ' Each recursive call reassigns m_listQueryResultRows, which this call no longer
                ' reads.
                Dim arrSubSubMenuRows As DataRow() = m_dtWorkingTable.Select(eMenuListTableColumns.ParentID.ToString + " = '" + CStr(SubMenuID) + "'", eMenuListTableColumns.OrderID.ToString)
                Dim intAllSubSubMenusIDs As List(Of Integer) = (arrSubSubMenuRows.Select(Function(x) CInt(x(0))).Distinct()).ToList
                intAllSubSubMenusIDs.Sort()
                For Each s In intAllSubSubMenusIDs
                    CreateSubMenu(SubMenuID, objNewMenuClassesDefinition.MenuName, s)
                Next

            End If
        Catch excError As Exception
            WriteErrorToFile("MenuParser", "CreateMainMenuSubItems", 0, 0, "While creating '" + ParentMenuName + "' sub menu items: " + ControlChars.NewLine + excError.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Returns a row for MenuID from m_listQueryResultRows, chosen by FromMemoryVer. The loop walks
    ''' down from the controller's memory version to the smallest FromMemoryVer listed for this ID,
    ''' and each version found on the way replaces drRow with the first row of that version. With no
    ''' versioned row, Min throws; the error is logged and Nothing is returned. A memory version
    ''' below every FromMemoryVer also gives Nothing.
    ''' </summary>
    Private Function GetMenuByVersion(ByVal MenuID As Integer) As DataRow
        Dim drRow As DataRow = Nothing
        Dim m_listIntMenusVersionWithID As List(Of Integer)
        Try

            m_listIntMenusVersionWithID = (From w In m_listQueryResultRows
                                           Where w(eMenuListTableColumns.MenuID) = MenuID And Trim(CStr(w(eMenuListTableColumns.FromMemoryVer))) <> ""
                                           Select CInt(w(eMenuListTableColumns.FromMemoryVer))).Distinct().ToList

            ' Get the most match version
            For i As Integer = m_intControllerMemoryVersion To m_listIntMenusVersionWithID.Min() Step -1
                If m_listIntMenusVersionWithID.Contains(i) Then
                    ' Get the first record
                    drRow = (From w In m_listQueryResultRows
                             Where w(eMenuListTableColumns.MenuID) = MenuID And Trim(CStr(w(eMenuListTableColumns.FromMemoryVer))) = i)(0)
                End If
            Next

        Catch excError As Exception
            WriteErrorToFile("MenuParser", "GetMenuByVersion", 0, 0, "In Parsing menu number:" + CStr(MenuID) + ControlChars.NewLine + excError.ToString)
            drRow = Nothing
        End Try

        Return drRow

    End Function

    ''' <summary>
    ''' Loads the dynamic lists JSON, numbers its rows like the menu list, and filters them by
    ''' version, family and ventilation type but not by level control. As with the menu list, a JSON
    ''' error is swallowed.
    ''' </summary>
    Private Sub LoadDynamicListsTableFromFileToDatatable()
        Dim objTable As DataTable
        Dim idc As System.Data.DataColumn

        Try
            If Not File.Exists(m_strDynamicListsFile) Then
                WriteErrorToFile("MenuParser", "LoadDynamicListsTableFromFileToDatatable", 0, 0, "File " + m_strDynamicListsFile + " is missing!!!")
                Exit Sub
            End If

            WriteLoggerFile("MenuParser", "LoadDynamicListsTableFromFileToDatatable", 0, 0, "START Loading Menu File: " + m_strDynamicListsFile + " into Datatable", 0, config_set.DebugSet.log_application_start_sequence, False, "", False, True, "", False)
            Utilities.DisposeObject(m_dtWorkingDynamicListsTable)
            m_dtWorkingDynamicListsTable = New DataTable("DynamicLists")

            objTable = New DataTable
            Using objFile As New StreamReader(m_strDynamicListsFile)

                Try
                    objTable = JsonConvert.DeserializeObject(Of DataTable)(objFile.ReadToEnd)
                Catch ex As Exception

                End Try

            End Using

            idc = New System.Data.DataColumn("ID")

            objTable.Columns.Add(idc)

            For intI As Integer = 0 To objTable.Rows.Count - 1

                objTable.Rows(intI)("ID") = intI + 1
            Next

            m_dtWorkingDynamicListsTable = objTable

            ' Version is filtered first here; each pass empties the table if nothing matches.
            GetSupportByControllerVersion(m_dtWorkingDynamicListsTable)
            GetSupportByControllerFamilyType(m_dtWorkingDynamicListsTable)
            GetSupportByControllerVentilationType(m_dtWorkingDynamicListsTable)

        Catch excError As Exception
            WriteErrorToFile("MenuParser", "LoadDynamicListsTableFromFileToDatatable", 0, 0, excError.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Copies only the ListName, Key and Value columns into the menu's DynamicListsTable and keeps
    ''' duplicate rows; m_objMenu must already exist.
    ''' </summary>
    Private Sub BuildDynamicListsTable()
        Dim v As New DataView(m_dtWorkingDynamicListsTable)
        m_objMenu.DynamicListsTable = v.ToTable("DynamicListsTable", False, eDynamicListsTableColumns.ListName.ToString, eDynamicListsTableColumns.Key.ToString, eDynamicListsTableColumns.Value.ToString)

    End Sub

    ''' <summary>
    ''' Replaces m_dtWorkingTable with the page elements JSON, numbered and filtered by version,
    ''' family and ventilation type; all later page work reads this table. The menu list is disposed
    ''' here, so the sub menu ID list and the set point table must already be saved.
    ''' </summary>
    Private Sub LoadMenuPagesElementsFromFileToDatatable()
        Dim objTable As DataTable
        Dim idc As System.Data.DataColumn

        Try


            If Not File.Exists(m_strPageElementsFile) Then
                WriteErrorToFile("MenuParser", "LoadDynamicListsTableFromFileToDatatable", 0, 0, "File " + m_strPageElementsFile + " is missing!!!")
                Exit Sub
            End If
            Dim lstMenuText As New List(Of String)
            Dim lstPageElements As New List(Of String)
            WriteLoggerFile("MenuParser", "LoadMenuPagesElementsFromFileToDatatable", 0, 0, "START Loading Menu File: " + m_strPageElementsFile + " into Datatable", 0, config_set.DebugSet.log_application_start_sequence, False, "", False, True, "", False)
            Utilities.DisposeObject(m_dtWorkingTable)

            m_dtWorkingTable = New DataTable("PageElements")
            objTable = New DataTable
            Using objFile As New StreamReader(m_strPageElementsFile)

                Try

                    objTable = JsonConvert.DeserializeObject(Of DataTable)(objFile.ReadToEnd)
                Catch ex As Exception

                End Try

            End Using

            idc = New System.Data.DataColumn("ID")

            objTable.Columns.Add(idc)

            For intI As Integer = 0 To objTable.Rows.Count - 1

                objTable.Rows(intI)("ID") = intI + 1
            Next

            m_dtWorkingTable = objTable

            GetSupportByControllerVersion(m_dtWorkingTable)
            GetSupportByControllerFamilyType(m_dtWorkingTable)
            GetSupportByControllerVentilationType(m_dtWorkingTable)

        Catch excError As Exception

            WriteErrorToFile("MenuParser", "LoadMenuPagesElementsFromFileToDatatable", 0, 0, excError.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one clsControllerDependentTable for each sub menu that has DependentTable text and at
    ''' least one menu object, using the class name of the first object. Menus missing from the tree
    ''' or from the definition dictionary are skipped, and their errors are swallowed.
    ''' </summary>
    Private Sub LoadDependentTables()
        Dim mniLayout As cMenu
        Dim mniMenusDefinition As clsMenuObjects

        m_listDependentTables.Clear()


        For Each intMenuID As Integer In m_listIntAllSubMenusIDs

            Try
                mniLayout = m_objMenu.FindItem(intMenuID)
                If mniLayout IsNot Nothing AndAlso mniLayout.DependentTable <> "" Then
                    mniMenusDefinition = m_listMenuTablesDefinition.Item(intMenuID)
                    If mniMenusDefinition.MenuObjects.Count > 0 Then
                        Dim newDependentTable As New clsControllerDependentTable(intMenuID, mniLayout.MenuParentID, mniMenusDefinition.MenuObjects(0).ClassName, mniLayout.DependentTable, "")
                        Dim dep As New Dictionary(Of String, String)
                        dep.Add(mniLayout.DependentTable, "")
                        m_listDependentTables.Add(newDependentTable)
                    End If
                End If
            Catch ex As Exception

            End Try
        Next
        ' The display checks and page rewrites run only when at least one dependent table exists.
        If m_listDependentTables.Count > 0 Then CheckDependentTablesCanBeDispaly()

    End Sub

    ''' <summary>
    ''' Asks the IsTblDisplay callback about each dependent table's class and stores the answer as
    ''' its message, then rewrites the page elements of the tables that have a message.
    ''' </summary>
    Private Sub CheckDependentTablesCanBeDispaly()
        For Each dt In m_listDependentTables
            Dim s = IsTblDisplay(dt.ClassName)
            dt.Message = s
        Next
        ChangePageElements()
    End Sub

    ''' <summary>
    ''' Rewrites the relay test Tab element only when a BoxesNumber callback was supplied.
    ''' </summary>
    Private Sub CheckExtensionBox()
        If BoxesNumber IsNot Nothing Then
            Dim dicExtBox As Dictionary(Of Integer, String)
            dicExtBox = BoxesNumber()
            ChangeRelaysTestPageElements(dicExtBox)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the AttributeValue of menu 57's Tab element from the box names. {Main, Ext 2} gives
    ''' Text:Main#Ext
    ''' 2,GroupName:Main#Ext2,VisibleGroups:Main#Ext2,SelectedGroup:Main,GroupTemplates:Table#Table.
    ''' Each list loses its trailing '#', and the final comma is removed.
    ''' </summary>
    Private Sub ChangeRelaysTestPageElements(ByVal ext As Dictionary(Of Integer, String))
        If ext IsNot Nothing Then
            Try
                Dim intMenuID As Integer = 57
                Dim dictext As New Dictionary(Of String, String)
                Dim strText As String = ""
                dictext.Add("Text:", "")
                dictext.Add("GroupName:", "")
                dictext.Add("VisibleGroups:", "")
                dictext.Add("SelectedGroup:", "")
                dictext.Add("GroupTemplates:", "")
                For Each rx In ext
                    dictext("Text:") += rx.Value & "#"
                    If rx.Value <> "Main" Then
                        ' Names other than Main must contain a space: the word after the first
                        ' space becomes the group suffix. A name without a space throws and is
                        ' logged.
                        Dim temp() As String = rx.Value.Split(" "c)
                        dictext("GroupName:") += "Ext" & temp(1) & "#"
                        dictext("VisibleGroups:") += "Ext" & temp(1) & "#"
                    Else
                        dictext("GroupName:") += rx.Value & "#"
                        dictext("VisibleGroups:") += rx.Value & "#"
                    End If
                    dictext("GroupTemplates:") += "Table" & "#"
                Next
                dictext.Item("SelectedGroup:") = "Main"
                For Each st In dictext
                    If st.Key <> "SelectedGroup:" Then
                        strText = strText + st.Key + st.Value.Substring(0, st.Value.Length - 1) + ","
                    Else
                        strText = strText + st.Key + st.Value + ","
                    End If
                Next
                strText = strText.Substring(0, strText.Length - 1)
                m_listQueryResultRows = m_dtWorkingTable.Select(eMenuPageElementsTableColumns.MenuID.ToString + " = '" + CStr(intMenuID) + "'")
                ' Only the first row whose AttributeName is Tab is changed; if there is none,
                ' nothing changes.
                Dim row As DataRow = m_listQueryResultRows.Where(Function(w) w(11) = "Tab").FirstOrDefault
                If Not row Is Nothing Then
                    row(12) = strText
                End If
            Catch ex As Exception
                WriteErrorToFile("ChangeRelaysTestPageElements", "", 0, 0, "")
            End Try
        End If
    End Sub


    ''' <summary>
    ''' For each dependent table with a message, selects the page element rows of its own menu, or
    ''' of its parent menu if its own has none. With a Tab element, only the tab that runs this
    ''' menu's command becomes a message control, and that tab's set point row is marked. Otherwise
    ''' every table-like control on the page becomes a message control, and the page's first set
    ''' point row is marked. Marked rows are removed at the end.
    ''' </summary>
    Private Sub ChangePageElements()
        Dim intRowsToBeRemoved As New List(Of Integer)
        Try

            For Each obj In m_listDependentTables
                Dim strTabName As String = ""
                Dim strSetPoint As String = ""
                If Not obj.Message = "" Then

                    If m_dtWorkingTable.Select(eMenuPageElementsTableColumns.MenuID.ToString + " = '" + CStr(obj.MenuID) + "'").Length > 0 Then
                        WriteLoggerFile("clsControllerLayoutPaser", "ChangePageElements", 0, 0, "Change the '" + CStr(obj.MenuID) + " " + obj.Message, 0, False, False, "", False, False, "", False)
                        m_listQueryResultRows = m_dtWorkingTable.Select(eMenuPageElementsTableColumns.MenuID.ToString + " = '" + CStr(obj.MenuID) + "'")
                    ElseIf m_dtWorkingTable.Select(eMenuPageElementsTableColumns.MenuID.ToString + " = '" + CStr(obj.ParentID) + "'").Length > 0 Then
                        WriteLoggerFile("clsControllerLayoutPaser", "ChangePageElements", 0, 0, "Change the '" + CStr(obj.ParentID) + " " + obj.Message, 0, False, False, "", False, False, "", False)
                        m_listQueryResultRows = m_dtWorkingTable.Select(eMenuPageElementsTableColumns.MenuID.ToString + " = '" + CStr(obj.ParentID) + "'")
                    End If

                    If m_listQueryResultRows.CopyToDataTable.Select(eMenuPageElementsTableColumns.AttributeName.ToString + " = 'Tab'").Count > 0 Then
                        Dim drTab As DataRow = m_listQueryResultRows.Where(Function(w) w(11) = "Tab").First

                        ParseTabAttributeValue(drTab, obj.MenuID, strTabName, strSetPoint)
                        ' An empty tab name means no tab runs this menu's command, so the whole
                        ' page is converted instead.
                        If strTabName <> "" Then
                            AddMessageContol(strTabName, obj.Message, obj.DepTableId)
                            Dim intIdxOfRowToBeRemoved As Integer = GetRemovingSetPointRowIdx(strSetPoint)
                            ' An index of 0 means no set point row was found, and each row is
                            ' added only once.
                            If intIdxOfRowToBeRemoved <> 0 AndAlso Not intRowsToBeRemoved.Contains(intIdxOfRowToBeRemoved) Then intRowsToBeRemoved.Add(intIdxOfRowToBeRemoved)
                        Else
                            AddMessageContol(obj.Message, obj.DepTableId)
                            Dim intIdxOfRowToBeRemoved As Integer = GetRemovingSetPointRowIdx()
                            If intIdxOfRowToBeRemoved <> 0 AndAlso Not intRowsToBeRemoved.Contains(intIdxOfRowToBeRemoved) Then intRowsToBeRemoved.Add(intIdxOfRowToBeRemoved)
                        End If

                    Else
                        AddMessageContol(obj.Message, obj.DepTableId)
                        Dim intIdxOfRowToBeRemoved As Integer = GetRemovingSetPointRowIdx()
                        If intIdxOfRowToBeRemoved <> 0 AndAlso Not intRowsToBeRemoved.Contains(intIdxOfRowToBeRemoved) Then intRowsToBeRemoved.Add(intIdxOfRowToBeRemoved)
                    End If
                End If
            Next

            ' Rows are removed in ascending order, and each removal shifts later rows up by one,
            ' hence the "- i". Rows 4 and 9 are removed as 4 and then 8.
            intRowsToBeRemoved.Sort()
            For i = 0 To intRowsToBeRemoved.Count - 1
                m_dtWorkingTable.Rows.RemoveAt(intRowsToBeRemoved(i) - i)
            Next

        Catch ex As Exception
            WriteErrorToFile("ChangePageElements", "", 0, 0, "")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the tab whose TabsCommands entry equals menuID, sets that tab's GroupTemplates entry
    ''' to MessageControl, and returns the tab's container and set point names. With
    ''' TabsContainers:t1#t2,GroupTemplates:Table#Table,TabsCommands:12#13,TabsSetpoints:s1#s2 and
    ''' menuID 13, it returns t2 and s2 and writes GroupTemplates:Table#MessageControl. If no
    ''' command matches, tblName and setPoint stay unchanged.
    ''' </summary>
    Private Sub ParseTabAttributeValue(ByRef row As DataRow, ByVal menuID As Integer, ByRef tblName As String, ByRef setPoint As String)
        'replacing ID:anycells:messageControl
        Dim lstRowProperty() As String = row.ItemArray(12).Split(",")
        Dim lstTabProperty() As String = Nothing
        Dim s1() As String = Nothing
        Dim lstTabProperty_GroupID() As String = Nothing
        Dim lstTabProperty_SetPoint() As String = Nothing
        Dim lstTabProperty_Command() As String = Nothing
        Dim propName As String = ""

        Dim strAtrributeValue As String = ""


        For Each prop As String In lstRowProperty
            s1 = prop.Split(CChar(PropertySeperator))
            Select Case s1(0) 'property name
                Case "TabsContainers"
                    lstTabProperty = s1(1).Split("#"c)
                Case "GroupTemplates"
                    lstTabProperty_GroupID = s1(1).Split("#"c)
                Case "TabsCommands"
                    lstTabProperty_Command = s1(1).Split("#"c)
                Case "TabsSetpoints"
                    lstTabProperty_SetPoint = s1(1).Split("#"c)
            End Select
        Next

        ' The lists are matched by position, so TabsContainers must have at least as many entries
        ' as TabsCommands, and every TabsCommands entry must be numeric for CDbl.
        If lstTabProperty_Command IsNot Nothing AndAlso lstTabProperty_GroupID IsNot Nothing Then
            For i = 0 To lstTabProperty_Command.Length - 1
                If CDbl(lstTabProperty_Command(i)) = menuID Then
                    lstTabProperty_GroupID(i) = "MessageControl"
                    tblName = lstTabProperty(i)
                    If i <= lstTabProperty_SetPoint.Length - 1 Then setPoint = lstTabProperty_SetPoint(i)
                End If
            Next
            propName = String.Join("#", lstTabProperty_GroupID)
        End If

        ' Rebuilds the value from the seven known properties in their original order and drops any
        ' other property. Each one adds a leading comma, and the first comma is removed at the
        ' end.
        For Each prop As String In lstRowProperty
            s1 = prop.Split(CChar(PropertySeperator))
            Select Case s1(0) 'property name
                Case "TabsText"
                    strAtrributeValue += ","
                    strAtrributeValue += String.Join(PropertySeperator, s1)
                Case "TabsContainers"
                    strAtrributeValue += ","
                    strAtrributeValue += String.Join(PropertySeperator, s1)
                Case "SelectedTab"
                    strAtrributeValue += ","
                    strAtrributeValue += String.Join(PropertySeperator, s1)
                Case "GroupTemplates"
                    strAtrributeValue += ","
                    s1(1) = propName
                    strAtrributeValue += String.Join(PropertySeperator, s1)
                Case "TabsCommands"
                    strAtrributeValue += ","
                    strAtrributeValue += String.Join(PropertySeperator, s1)
                Case "TabsSetpoints"
                    strAtrributeValue += ","
                    strAtrributeValue += String.Join(PropertySeperator, s1)
                Case "ContainerCSS"
                    strAtrributeValue += ","
                    strAtrributeValue += String.Join(PropertySeperator, s1)
                Case Else


            End Select
        Next
        row(12) = strAtrributeValue.Remove(0, 1)

    End Sub

    ''' <summary>
    ''' Turns every Table, SettingControl or Accordion row of the current selection into a
    ''' MessageControl. It appends MessageText and, unless the dependent table is hardware, a
    ''' LinkBtn. A value that was empty starts with a comma, which is trimmed: an empty value with
    ''' message M and table T becomes MessageText:M,LinkBtn:T.
    ''' </summary>
    Private Sub AddMessageContol(ByVal msg As String, ByVal deptbl As String)
        Dim attValue As Object

        For Each row As DataRow In m_listQueryResultRows

            attValue = row.ItemArray(11)

            If attValue = "Table" OrElse _
            attValue = "SettingControl" OrElse _
                attValue = "Accordion" Then
                row(11) = "MessageControl"
                row(12) += ",MessageText:" & msg
                If deptbl <> "hardware" Then row(12) += ",LinkBtn:" & deptbl
                If row(12).ToString.Substring(0, 1) = "," Then
                    row(12) = row(12).ToString.Remove(0, 1)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Converts only the first table-like row whose value contains tblName, then stops; for
    ''' hardware no LinkBtn is added.
    ''' </summary>
    Private Sub AddMessageContol(ByVal tblName As String, ByVal msg As String, ByVal deptbl As String)
        Dim attValue As Object

        For Each row As DataRow In m_listQueryResultRows

            attValue = row.ItemArray(11)

            If attValue = "Table" OrElse _
            attValue = "SettingControl" OrElse _
                attValue = "Accordion" Then
                If row.ItemArray(12).Contains(tblName) Then
                    row(11) = "MessageControl"
                    row(12) += ",MessageText:" & msg

                    If deptbl = "hardware" Then
                        Exit For
                    Else
                        row(12) += ",LinkBtn:" & deptbl
                    End If
                    Exit Sub 'Exit Sub because the table was found, so there is no point looping and adding the message for setting controls and accordions
                End If
                If row(12).ToString.Substring(0, 1) = "," Then
                    row(12) = row(12).ToString.Remove(0, 1)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the position in m_dtWorkingTable of the first SetPoint row in the current selection.
    ''' Return Nothing gives 0 for an Integer, which callers read as no row.
    ''' </summary>
    Private Function GetRemovingSetPointRowIdx() As Integer
        Dim intColIdx As Integer
        Dim aa As DataRow
        For Each aa In m_listQueryResultRows
            If aa.ItemArray(11) = "SetPoint" Then
                Return m_dtWorkingTable.Rows.IndexOf(m_listQueryResultRows(intColIdx))
            Else : intColIdx += 1
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Same search, but the SetPoint row's value must also contain setPoint; an empty setPoint
    ''' finds nothing.
    ''' </summary>
    Private Function GetRemovingSetPointRowIdx(ByVal setPoint As String) As Integer
        Dim intColIdx As Integer = 0
        If setPoint <> "" Then
            For Each row As DataRow In m_listQueryResultRows
                If row.ItemArray(11) = "SetPoint" AndAlso row.ItemArray(12).Contains(setPoint) Then
                    Return m_dtWorkingTable.Rows.IndexOf(m_listQueryResultRows(intColIdx))
                Else
                    intColIdx += 1
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' For each sub menu ID that exists in the tree, selects its page element rows and builds its
    ''' page content from them. An error for one menu is logged and the next menu continues.
    ''' </summary>
    Private Sub LoadPageElementsFromFile()
        Dim mniLayout As cMenu

        For Each intMenuID As Integer In m_listIntAllSubMenusIDs
            Try

                mniLayout = m_objMenu.FindItem(intMenuID)

                If mniLayout IsNot Nothing Then

                    m_listQueryResultRows = m_dtWorkingTable.Select(eMenuPageElementsTableColumns.MenuID.ToString + " = '" + CStr(intMenuID) + "'")

                    ' load page elements
                    SetMenuPageElements(mniLayout)

                End If

            Catch excError As Exception
                WriteErrorToFile("MenuParser", "LoadPageElementsFromFile", 0, 0, "seeing menu number '" + CStr(intMenuID) + "' elements:" + ControlChars.NewLine + excError.ToString)

            End Try
        Next

    End Sub

    ''' <summary>
    ''' Adds one clsPageContentItem for each page element row whose AttributeName parses as an
    ''' eContentType, with its parameters parsed from AttributeValue. A SetPoint element also
    ''' registers a definition under 100000 plus its Command and builds the set point page. Both
    ''' lists are taken before the loop because SetMenuSetPointElement reassigns
    ''' m_listQueryResultRows.
    ''' </summary>
    Private Sub SetMenuPageElements(ByRef MenuItem As cMenu)
        'this  sub is called to set the presentation layer elements ordered and prepared like the customer wants.

        Dim listPageElements As List(Of String) = Nothing
        Dim listPageElementsProp As List(Of String) = Nothing

        Try
            listPageElements = (From x In m_listQueryResultRows
                                Select strValue = x(eMenuPageElementsTableColumns.AttributeName).ToString()).ToList()

            listPageElementsProp = (From x In m_listQueryResultRows
                                    Select strValue = x(eMenuPageElementsTableColumns.AttributeValue).ToString()).ToList()

        Catch ex As Exception
            WriteErrorToFile("MenuParser", "SetMenuPageElements", 0, 0, ex.ToString)
        End Try

        'For each element 
        For intI As Integer = 0 To listPageElements.Count - 1
            'list contains element
            Try
                Dim element As New clsPageContentItem

                If Not [Enum].TryParse(listPageElements(intI), element.Type) Then
                    Continue For
                End If
                ' parse prop
                If listPageElementsProp(intI) <> "" Then
                    Dim prop As String = listPageElementsProp(intI)
                    ParseElements(prop, Nothing, element.Param)

                    If element.Type = eContentType.SetPoint Then
                        Dim intSetPointMenuID As Integer
                        ' Command is added to the prefix, so Command 37 gives 100037. A missing
                        ' Command key throws, and only this element is lost.
                        intSetPointMenuID = SetPointMenuIDPPrefix + element.Param.Item(SetPointMenuIDPropName)
                        Dim strSetPointID As String
                        If element.Param.ContainsKey("ID") Then
                            strSetPointID = element.Param.Item("ID")
                        Else
                            strSetPointID = MENU_ID_NONE
                        End If

                        ' Command serves as both the command ID and the command version of the
                        ' definition, and the class name comes from the Name parameter.
                        SetSetPointObjectsDefinition(MenuItem.MenuName, intSetPointMenuID, MenuItem.CacheAvailability, element.Param.Item("Name"), element.Param.Item(SetPointMenuIDPropName), element.Param.Item(SetPointMenuIDPropName), MenuItem.IsBackToMainScreenAfterSPSave, MenuItem.TableRefreshRate, MenuItem.IsSendToAll)
                        SetMenuSetPointElement(MenuItem, intSetPointMenuID, strSetPointID)

                    End If
                End If
                ' add the element to the collection
                MenuItem.m_objPage.lsElement.Add(element)
            Catch excError As Exception
                WriteErrorToFile("Layout Parser", "SetMenuPageElements", 0, 0, "While Getting page elements of Menu ====>   '" + MenuItem.MenuName + "'   <====" + ControlChars.NewLine + excError.ToString)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Fills whichever target is not Nothing, after removing all quotes; "Name:x,ID:2;Command:5"
    ''' gives Name=x, ID=2 and Command=5. Only the text between the first and second ':' is kept as
    ''' the value. A property without ':' throws, and a repeated name throws on Add.
    ''' </summary>
    Private Sub ParseElements(ByVal ElementsString As String, ByRef ListReturnedValues As List(Of Object), ByRef DictionaryReturnedValue As Dictionary(Of String, Object))
        ' start to look for the wanted Property
        ' the elements are separated by ';', the properties by ',' and each property is PropertyName:PropertyValue

        Dim listElementsString As List(Of String)

        Dim MenuObjectsArray() As Object

        ElementsString = ElementsString.Replace("""", "")
        listElementsString = New List(Of String)(ElementsString.Split(CChar(ElementsSeperator)))
        ' This enumerates the List, so each Property of each menu item is checked
        For Each varMemberProperty As String In listElementsString
            MenuObjectsArray = varMemberProperty.Split(CChar(PropertiesSeperator))

            For Each varStringProperty As String In MenuObjectsArray
                If ListReturnedValues IsNot Nothing Then
                    ' add to the list only the second value (id:value), this will be used for example to
                    ' "lsSimpleTextObject"
                    ListReturnedValues.Add(varStringProperty.Split(CChar(PropertySeperator))(1))
                End If
                If DictionaryReturnedValue IsNot Nothing Then
                    ' add to the dictionary the property and then later use the 'Item' of the dictionary to work
                    ' with basicProperties
                    DictionaryReturnedValue.Add(varStringProperty.Split(CChar(PropertySeperator))(0), varStringProperty.Split(CChar(PropertySeperator))(1))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Registers a set point page definition unless its ID is already taken; then the first
    ''' definition stays and the duplicate is logged.
    ''' </summary>
    Private Sub SetSetPointObjectsDefinition(ByVal SetPointMenuName As String, ByVal SetPointMenuID As Integer, ByVal SetPointCacheAvailability As Boolean, ByVal SetPointClassName As String, ByVal SetPointCommandID As Integer, ByVal SetPointCommandVersion As Integer, ByVal IsBackToMainScreenAfterSPSave As Boolean, ByVal TableRefreshRate As Integer, ByVal IsSendToAll As Boolean)
        Dim objSetPointMenuItem As New clsMenuObjects(SetPointMenuName, SetPointMenuID, False, SetPointClassName, SetPointCommandID, SetPointCommandVersion, False, IsBackToMainScreenAfterSPSave, TableRefreshRate, IsSendToAll)

        If Not m_listMenuTablesDefinition.ContainsKey(SetPointMenuID) Then
            m_listMenuTablesDefinition.Add(SetPointMenuID, objSetPointMenuItem)
        Else
            WriteErrorToFile("Layout Parser", "SetSetPointObjectsDefinition", 0, 0, "MenuName ====>   '" + SetPointMenuName + "'   <====")
        End If
    End Sub

    ''' <summary>
    ''' Builds the set point page only when page element rows exist for the set point menu and the
    ''' menu has no page under SetPointID yet. AffectedMenus, cache availability and IsSendToAll
    ''' come from the saved set point menu row, and empty cells give False.
    ''' </summary>
    Private Sub SetMenuSetPointElement(ByRef MenuItem As cMenu, ByVal SetPointMenuID As Integer, ByVal SetPointID As String)
        Dim listSetPointRow As List(Of DataRow)

        listSetPointRow = m_dtWorkingTable.Select(eMenuPageElementsTableColumns.MenuID.ToString + " = '" + CStr(SetPointMenuID) + "'").ToList


        If listSetPointRow.Count > 0 And Not MenuItem.m_objSetPointPage.ContainsKey(SetPointID) Then

            MenuItem.m_objSetPointPage.Add(SetPointID, New clsPage())

            MenuItem.m_objSetPointPage.Item(SetPointID).MenuID = SetPointMenuID

            ' Reads the saved set point table, because m_dtWorkingTable now holds page elements.
            m_listQueryResultRows = m_dtWorkingSetPointTable.Select(eMenuListTableColumns.MenuID.ToString + " = '" + CStr(SetPointMenuID) + "'")
            If m_listQueryResultRows IsNot Nothing AndAlso m_listQueryResultRows.Count > 0 Then

                MenuItem.m_objSetPointPage.Item(SetPointID).AffectedMenus = m_listQueryResultRows(0).ItemArray(eMenuListTableColumns.AffectedMenus).ToString().Split(m_arrAffectedMenusSeperators, StringSplitOptions.RemoveEmptyEntries)

                If m_listQueryResultRows(0).ItemArray(eMenuListTableColumns.CacheAvailability) IsNot Nothing And Not m_listQueryResultRows(0).ItemArray(eMenuListTableColumns.CacheAvailability) = String.Empty Then
                    MenuItem.m_objSetPointPage.Item(SetPointID).IsCacheAvailability = Convert.ToBoolean(m_listQueryResultRows(0).ItemArray(eMenuListTableColumns.CacheAvailability))
                Else
                    MenuItem.m_objSetPointPage.Item(SetPointID).IsCacheAvailability = False
                End If

                If m_listQueryResultRows(0).ItemArray(eMenuListTableColumns.IsSendToAll) IsNot Nothing And Not m_listQueryResultRows(0).ItemArray(eMenuListTableColumns.IsSendToAll) = String.Empty Then
                    MenuItem.m_objSetPointPage.Item(SetPointID).IsSendToAll = Convert.ToBoolean(m_listQueryResultRows(0).ItemArray(eMenuListTableColumns.IsSendToAll))
                Else
                    MenuItem.m_objSetPointPage.Item(SetPointID).IsSendToAll = False
                End If

            End If

            SetSetPointPageElements(MenuItem, listSetPointRow, SetPointID)
        End If
    End Sub

    'Sets set point page elements

    Private Sub SetSetPointPageElements(ByRef MenuItem As cMenu, ByVal SetPointDefinitionRow As List(Of DataRow), ByVal SetPointID As String)
        ' Names and values are each collected without empty entries and then paired by position.
        ' The intI check below keeps a shorter value list from throwing, and elements whose name
        ' is not an eContentType are skipped.
        Dim listPageElements As List(Of String) = Nothing
        Dim listPageElementsProp As List(Of String) = Nothing
        Dim listClass As Dictionary(Of String, String) = Nothing

        Try
            listPageElements = (From x In SetPointDefinitionRow
                                Where x(eMenuPageElementsTableColumns.AttributeName) <> ""
                                Select strValue = x(eMenuPageElementsTableColumns.AttributeName).ToString()).ToList()
            listPageElementsProp = (From x In SetPointDefinitionRow
                                    Where x(eMenuPageElementsTableColumns.AttributeValue) <> ""
                                    Select strValue = x(eMenuPageElementsTableColumns.AttributeValue).ToString()).ToList()

        Catch ex As Exception

        End Try
        'For each element 
        For intI As Integer = 0 To listPageElements.Count - 1
            'list contains element
            Try
                Dim element As New clsPageContentItem

                If Not [Enum].TryParse(listPageElements(intI), element.Type) Then
                    Continue For
                End If

                ' parse prop
                If intI < listPageElementsProp.Count AndAlso listPageElementsProp(intI) <> "" Then
                    Dim prop As String = listPageElementsProp(intI)
                    ParseElements(prop, Nothing, element.Param)

                End If
                ' add css
                If listClass IsNot Nothing AndAlso listClass(listPageElements(intI)) <> "" Then
                    element.lsCss = listClass(listPageElements(intI)).Split(","c).ToList()
                End If
                ' add the element to the collection
                MenuItem.m_objSetPointPage.Item(SetPointID).lsElement.Add(element)
            Catch ex As Exception

            End Try
        Next

    End Sub

    ''' <summary>
    ''' Clears arrays, lists, sorted lists, dictionaries and DataTables through late binding, then
    ''' calls Dispose on the object. All errors are ignored, and the caller's variable is set to
    ''' Nothing.
    ''' </summary>
    Private Sub DisposeObject(ByRef ObjToDispose As Object)
        Dim ObjectTypeInfo As Type
        Dim strObjectType As String
        If ObjToDispose IsNot Nothing Then
            ObjectTypeInfo = ObjToDispose.GetType()
            Try
                If ObjectTypeInfo.IsArray Then
                    Array.Clear(ObjToDispose, 0, ObjToDispose.length)

                End If
                strObjectType = ObjectTypeInfo.Name
                If strObjectType = "List`1" Or strObjectType = "SortedList`2" Or strObjectType = "DataTable" Or strObjectType.Contains("Dictionary") Then
                    ObjToDispose.clear()
                End If
            Catch ex As Exception

            End Try

        End If
        Try
            If Not ObjToDispose Is Nothing Then
                ObjToDispose.Dispose()
            End If
        Catch ex As Exception

        End Try
        ObjToDispose = Nothing
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
