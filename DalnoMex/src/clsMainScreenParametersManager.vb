' Loads a tab-separated table of main-screen parameter definitions when the object is built, then
' works out which parameters apply to a given controller and in what grid order they show. The
' header row fixes the column layout. Each data row becomes a definition in the main list, and
' rows with a relevant-screen entry are also added to the fast-main-screen list.
' LoadControllerType stores the controller type and version and tests each row's relevance string
' against them and against the RelevencyTypes groups built in the constructor. It then calls
' UpdateItemsGridIndex to rebuild the displayed and relevant key lists. Key lookups go through
' shared search fields read by the FindItem predicate, and updates copy an item out, remove it,
' change it and insert it back at the same index.
Imports System.Web.Script.Serialization
Imports log4net
Imports TeldaRo

''' <summary>
''' Every list and dictionary below belongs to one instance. The relevance groups are completed in
''' the constructor, and the definition lists are filled from the file named there.
''' </summary>
Public Class clsMainScreenParametersManager

    ''' <summary>
    ''' Starts with three fixed platinum types; the constructor appends the virtual platinum range.
    ''' Matched when a row's relevance lists the ALL_PP token.
    ''' </summary>
    Dim ALL_PP As List(Of RelevencyTypes) = New List(Of RelevencyTypes)(New clsMainScreenParametersManager.RelevencyTypes() {RelevencyTypes.PLATINUM_PLUS, RelevencyTypes.PLATINUM_PRO, RelevencyTypes.PLATINUM_PIGS})
    ''' <summary>
    ''' Like ALL_PP but also holds PLATINUM_2_82; matched for the ALL_P token.
    ''' </summary>
    Dim ALL_PLATINUMS As List(Of RelevencyTypes) = New List(Of RelevencyTypes)(New clsMainScreenParametersManager.RelevencyTypes() {RelevencyTypes.PLATINUM_PLUS, RelevencyTypes.PLATINUM_PRO, RelevencyTypes.PLATINUM_2_82, RelevencyTypes.PLATINUM_PIGS})
    ''' <summary>
    ''' Holds only fixed AC2000 values and is used solely through Contains, so the repeated
    ''' AC2000_BREEDER entry changes no result.
    ''' </summary>
    Dim ALL_AC As LinkedList(Of RelevencyTypes) =
            New LinkedList(Of RelevencyTypes)(New clsMainScreenParametersManager.RelevencyTypes() {RelevencyTypes.AC2000_BREEDER, RelevencyTypes.AC2000_BREEDER, RelevencyTypes.AC2000_BROILER, RelevencyTypes.AC2000_HP_BROILER, RelevencyTypes.AC2000_PLUS_BREEDER, RelevencyTypes.AC2000_PIG, RelevencyTypes.AC2000_PLUS_PIG, RelevencyTypes.AC2000_PLUS_BROILER})
    ''' <summary>
    ''' Empty until the constructor adds the virtual platinum range (1100 to 1121).
    ''' </summary>
    Dim ALL_NEW_PLATINUMS As List(Of RelevencyTypes) = New List(Of RelevencyTypes)
    ''' <summary>
    ''' Gets the same values as ALL_NEW_PLATINUMS, minus the four layer members removed in the
    ''' constructor.
    ''' </summary>
    Dim ALL_NEW_PLATINUMS_WITHOUT_LAYERS As List(Of RelevencyTypes) = New List(Of RelevencyTypes)
    ''' <summary>
    ''' Filled with the virtual platinum members whose name contains BREEDER; four of the shown enum
    ''' members match.
    ''' </summary>
    Dim ALL_BREEDER_PLATINUMS As List(Of RelevencyTypes) = New List(Of RelevencyTypes)

    ''' <summary>
    ''' One entry per accepted row, in file order. Positions in this list are what m_intItemIndex
    ''' and IndexInGrid refer to.
    ''' </summary>
    Private m_structListMainScreenParamsDef As List(Of MainScreenParameterExtendDefinition) = New List(Of MainScreenParameterExtendDefinition)
    ''' <summary>
    ''' Rows whose relevant-screen column is not empty, in file order.
    ''' </summary>
    Private m_structListFastMainScreenParamsDef As List(Of MainScreenParameterExtendDefinition) = New List(Of MainScreenParameterExtendDefinition)
    ''' <summary>
    ''' Scratch copy that GetItem and GetItemFastMainScreen fill and the update subs change before
    ''' inserting it back.
    ''' </summary>
    Private m_structItem As MainScreenParameterExtendDefinition
    ''' <summary>
    ''' Display-language names, appended in file order during loading.
    ''' </summary>
    Private m_strListMainScreenParamsNames As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Enum key names (not display names) of the fast rows; IsFastMainScreenParameter tests
    ''' membership by that text.
    ''' </summary>
    Private m_strListFastMainScreenParamsNames As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Each table appears once; only rows whose trimmed screen value is exactly "FastMainScreen"
    ''' add to it.
    ''' </summary>
    Private m_strListFastMainScreenTables As List(Of ParameterTable) = New List(Of ParameterTable)
    Private m_strListAllwaysDisplayParamsNames As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Rebuilt by UpdateItemsGridIndex: keys that are both shown and relevant, in main-list order.
    ''' </summary>
    Private m_enumListDisplayedItemsKeys As List(Of MainScreenParametersKeys) = New List(Of MainScreenParametersKeys)
    Private m_enumListFastMainScreenDisplayedItemsKeys As List(Of MainScreenParametersKeys) = New List(Of MainScreenParametersKeys)
    ''' <summary>
    ''' Parameter key text to grid row. Only the first assignment for a key is kept.
    ''' </summary>
    Private m_intListFastMainScreenItemsRowsIndexes As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
    Private m_intListMainScreenItemsRowsIndexes As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Keys marked relevant by the last LoadControllerType, rebuilt with the displayed lists.
    ''' </summary>
    Private m_enumListRelevantItemsKeys As List(Of MainScreenParametersKeys) = New List(Of MainScreenParametersKeys)
    Private m_enumListFastMainScreenRelevantItemsKeys As List(Of MainScreenParametersKeys) = New List(Of MainScreenParametersKeys)
    ''' <summary>
    ''' Search target read by FindItem. It is set just before each FindIndex call, so every search
    ''' overwrites the previous one.
    ''' </summary>
    Private m_strItemToSearch As MainScreenParametersKeys
    Private m_strSearchItemBy As String
    ''' <summary>
    ''' Result of the last search, or the loop position in the reset subs. GetItem,
    ''' GetItemFastMainScreen and the update subs read it as the list index.
    ''' </summary>
    Private m_intItemIndex As Integer
    Private m_enumControllerType As ControllerType
    ''' <summary>
    ''' Filled by LoadControllerType in MAJOR, MINOR, REVISION order; CheckVersion reads it by those
    ''' constants.
    ''' </summary>
    Private m_intControllerVersion As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Indexes into both m_intControllerVersion and a split "a.b.c" version entry.
    ''' </summary>
    Const MAJOR = 0
    Const MINOR = 1
    Const REVISION = 2
    ''' <summary>
    ''' Initial DisplayStatus for every loaded row.
    ''' </summary>
    Const SHOW_ITEM = True

    ''' <summary>
    ''' Created in the constructor and held by UpdateItemData and the two SetMemberDefault subs
    ''' around their remove, change and insert sequence.
    ''' </summary>
    Private m_objSyncLock As Object

    ''' <summary>
    ''' Column of the relevance string, located by the "ParameterRelevent" header.
    ''' </summary>
    Private m_intReleventInfoColumn As Int16
    ''' <summary>
    ''' Column of the "ParameterTable" header. The relevant-screen, category, position, title, icon,
    ''' short-key and unit-type columns follow at fixed offsets 1 to 7.
    ''' </summary>
    Private m_intParameterTableColumn As Int16
    Private m_intParameterCategoryColumn As Int16
    Private m_intParameterPositionColumn As Int16
    Private m_intParameterRelevantScreenColumn As Int16
    ''' <summary>
    ''' Header text keyed by column index, for every column from the ParameterTable column to the
    ''' end.
    ''' </summary>
    Private m_strListMetaDataColumn As Dictionary(Of Int16, String) = New Dictionary(Of Short, String)
    Private m_objSerializer As JavaScriptSerializer = New JavaScriptSerializer
    ''' <summary>
    ''' Table name to the keys of its rows, in file order; a key listed twice in the file appears
    ''' twice.
    ''' </summary>
    Private m_dicTablesItems As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Selects the field that UpdateItemData and the SetMemberDefault subs change. Key and
    ''' ParameterType have no case there, so passing them only removes and reinserts the item
    ''' unchanged.
    ''' </summary>
    Private Enum MainScreenParameterDefinitionStructMembers
        Key = 0
        Name = 1
        AllLanguageNames = 2
        DisplayStatus = 3
        IndexInGrid = 4
        value = 5
        AllwayDisplay = 6
        IsRelevent = 7
        ParameterType = 8
    End Enum

    ''' <summary>
    ''' Completes the relevance groups first because ParameterReleventForDisplay needs them, then
    ''' loads the file. Relevance is decided later by LoadControllerType.
    ''' </summary>
    Sub New(_MainScreenParamsFileName As String, DisplayLanguage As Lang)
        m_objSyncLock = New Object
        ' The range is inclusive, so the marker values 1100 and 1121 are added along with the
        ' twenty members between them (22 values in all).
        For VType As RelevencyTypes = RelevencyTypes.VIRTUAL_PLATINUM_CONTROLS_START To RelevencyTypes.VIRTUAL_PLATINUM_CONTROLS_END
            ALL_PP.Add(VType)
            ALL_PLATINUMS.Add(VType)
            ALL_NEW_PLATINUMS.Add(VType)
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Add(VType)
            ' Breeder membership is decided from the enum member's name, so a renamed member
            ' changes the group.
            If VType.ToString.ToUpper.Contains("BREEDER") Then
                ALL_BREEDER_PLATINUMS.Add(VType)
            End If
        Next
        ' Every layer type is taken out of the list without layers.
        ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_LAYERS_PRECISION)
        ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_PRO_LAYER_PRECISION)
        ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_LAYERS_STANDARD)
        ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_PRO_LAYERS_STANDARD)
        ' The Boolean result is not checked. A missing file or a failing row leaves the lists
        ' empty or partly filled.
        LoadMainScreenListFromFile(_MainScreenParamsFileName, DisplayLanguage)
    End Sub


    ''' <summary>
    ''' Returns False for a missing file or for any row that throws, and stops at that row; rows
    ''' already added stay. Rows with one field or an unparsable key are skipped without counting.
    ''' </summary>
    Private Function LoadMainScreenListFromFile(_FileName As String, DisplayLanguage As Lang) As Boolean
        Dim MainScreenParamsFileLines As List(Of String)
        Dim LineParsed() As String
        Dim FilePath As String

        Dim LineCounter As Integer = 0

        Dim Item As MainScreenParameterExtendDefinition

        Dim ParamType As ParameterType = ParameterType.Status

        ' The language columns: the values up to END_OF_LANGUAGE.
        Dim AllLanguages() As Lang = DirectCast([Enum].GetValues(GetType(Lang)), Lang()).Where(Function(l) l <= Lang.END_OF_LANGUAGE).ToArray()
        Dim Col As Integer

        Dim SearchForName As Boolean = False

        Try
            ' Only the two definition lists and the table dictionary are cleared. The name lists
            ' and the fast-table list keep whatever they held.
            m_structListMainScreenParamsDef.Clear()
            m_structListFastMainScreenParamsDef.Clear()
            m_dicTablesItems.Clear()

            FilePath = _FileName
            SearchForName = False
            If My.Computer.FileSystem.FileExists(FilePath) Then

                MainScreenParamsFileLines = System.IO.File.ReadAllLines(FilePath).ToList

                ' Array.IndexOf gives -1 when the header is absent, which would shift every
                ' derived column down to 0, 1, 2 and so on.
                m_intParameterTableColumn = FindColumnNumber(MainScreenParamsFileLines(0).Split(vbTab), "ParameterTable")
                ' Example: with ParameterTable at column 12, the screen, category and position
                ' columns are 13, 14 and 15, and title, icon, short key and unit type are 16 to
                ' 19.
                m_intParameterRelevantScreenColumn = m_intParameterTableColumn + 1
                m_intParameterCategoryColumn = m_intParameterTableColumn + 2
                m_intParameterPositionColumn = m_intParameterTableColumn + 3

                ' Must run after m_intParameterTableColumn is set, because its loop starts at that
                ' column.
                SetMetaDataColumnsRefernce(MainScreenParamsFileLines(0).Split(vbTab))

                ' The header row is dropped so that every remaining line is treated as data.
                MainScreenParamsFileLines = MainScreenParamsFileLines.Skip(1).ToList

                For Each Line As String In MainScreenParamsFileLines

                    LineParsed = Line.Split(vbTab)

                    ' A line with no tab, such as a blank line, yields one field and is skipped.
                    If LineParsed.Length = 1 Then
                        Continue For
                    End If

                    Try
                        Item = Nothing
                        Item = New MainScreenParameterExtendDefinition

                        Dim ParsOk As Boolean = False
                        Try
                            ' Enum.Parse accepts a member name or a numeric string. A failure
                            ' skips the row via Continue For, so LineCounter does not advance.
                            Item.Key = [Enum].Parse(Item.Key.GetType, LineParsed(0))
                        Catch ex As Exception
                            ParsOk = True
                            Continue For
                        End Try


                        ' The Lang value is used directly as the column index, and an empty cell
                        ' falls back to column 1. A value beyond the row's last column throws and
                        ' ends the load.
                        Item.Name = LineParsed(DisplayLanguage)
                        If Item.Name = "" Then
                            Item.Name = LineParsed(1)
                        End If

                        Item.AllLanguageNames = New List(Of String)
                        ' One entry per Lang value up to END_OF_LANGUAGE, in enum order, each read
                        ' from the column whose index is that value. GetItemNameByKey and the Name
                        ' reset index this list by Lang value.
                        For Col = 0 To AllLanguages.Length - 1
                            Item.AllLanguageNames.Add(LineParsed(AllLanguages(Col)))
                        Next

                        Item.DisplayStatus = SHOW_ITEM
                        ' LineCounter counts only accepted rows. Example: header, a blank line, a
                        ' bad key, then STATUS_START; STATUS_START gets 0.
                        Item.IndexInGrid = LineCounter
                        Item.AllwayDisplay = False

                        ' Quotes are stripped here; ParameterReleventForDisplay parses the
                        ' remaining "[types],[versions]" text.
                        Item.ReleventInfo = LineParsed(m_intReleventInfoColumn).Replace(Chr(34), "")

                        ' The type is sticky. A section-start key switches it, and that row and
                        ' every later row take it until the next section key; rows before any
                        ' section key are Status.
                        Select Case Item.Key
                            Case MainScreenParametersKeys.STATUS_START
                                ParamType = ParameterType.Status
                            Case MainScreenParametersKeys.SENSORS_START
                                ParamType = ParameterType.Sensor
                            Case MainScreenParametersKeys.RELAYS_START
                                ParamType = ParameterType.Active
                            Case MainScreenParametersKeys.HISTORY_START
                                ParamType = ParameterType.History
                        End Select

                        ' The table cell is tried as JSON metadata. A plain table name or "#"
                        ' leaves the metadata unchanged, because the deserializer's exception is
                        ' swallowed.
                        SetParameterMetaData(LineParsed, Item.ParameterMetaData)

                        ' Every row starts relevant; LoadControllerType later sets the real value.
                        Item.IsRelevent = True
                        Item.Type = ParamType
                        Item.Category = LineParsed(m_intParameterCategoryColumn)
                        Item.Title = LineParsed(m_intParameterTableColumn + 4)
                        Item.Icon = LineParsed(m_intParameterTableColumn + 5)
                        Item.ShortKeyName = LineParsed(m_intParameterTableColumn + 6)
                        Dim _unitType As MDT_UnitTypes = MDT_UnitTypes.UT_Text
                        ' Enum.TryParse resets its out argument to the enum's zero value when
                        ' parsing fails, so the result on failure is that zero value.
                        If [Enum].TryParse(LineParsed(m_intParameterTableColumn + 7), _unitType) Then
                        End If
                        Item.UnitType = _unitType

                        ' A non-numeric cell leaves Position at its default. A number outside the
                        ' Short range makes CShort throw, which ends the load.
                        If IsNumeric(LineParsed(m_intParameterPositionColumn)) Then
                            Item.Position = CShort(LineParsed(m_intParameterPositionColumn))
                        End If

                        Try
                            ' "#" or an unknown table name both map to General, so General also
                            ' collects rows with typos in this cell.
                            If LineParsed(m_intParameterTableColumn) = "#" Then
                                Item.Table = ParameterTable.General
                            Else
                                Item.Table = [Enum].Parse(Item.Table.GetType, LineParsed(m_intParameterTableColumn))
                            End If

                        Catch ex As Exception
                            Item.Table = ParameterTable.General
                        End Try

                        ' The stored list is taken out and added back with the new key; the net
                        ' effect is appending the key to that table's list.
                        If m_dicTablesItems.ContainsKey(Item.Table.ToString) Then
                            Dim _List As List(Of String) = m_dicTablesItems(Item.Table.ToString)
                            m_dicTablesItems.Remove(Item.Table.ToString)
                            _List.Add(Item.Key.ToString)
                            m_dicTablesItems.Add(Item.Table.ToString, _List)
                        Else
                            m_dicTablesItems.Add(Item.Table.ToString, New List(Of String)({Item.Key.ToString}))
                        End If

                        LineCounter += 1

                        m_structListMainScreenParamsDef.Add(Item)
                        m_strListMainScreenParamsNames.Add(Item.Name)
                        ' RelevantScreen is set after the row is added to the main list and before
                        ' it is added to the fast list.
                        If LineParsed(m_intParameterRelevantScreenColumn) <> "" Then
                            Item.RelevantScreen = LineParsed(m_intParameterRelevantScreenColumn)
                            m_structListFastMainScreenParamsDef.Add(Item)
                            m_strListFastMainScreenParamsNames.Add(Item.Key.ToString)

                            ' Any other non-empty screen value still puts the row in the fast
                            ' lists but does not register its table.
                            If Trim(Item.RelevantScreen) = "FastMainScreen" Then
                                If Not m_strListFastMainScreenTables.Contains(Item.Table) Then
                                    m_strListFastMainScreenTables.Add(Item.Table)
                                End If
                            End If


                        End If

                    Catch ex As Exception
                        ' An exception in any row, typically a short row indexed past its end,
                        ' stops the load here with False.
                        Return False
                    End Try

                Next
            Else
                Return False
            End If

            Return True
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Predicate for List.FindIndex. Its arguments come from m_strItemToSearch and
    ''' m_strSearchItemBy, so those must be set before each search; every caller shown uses "Key".
    ''' </summary>
    Private Function FindItem(item As MainScreenParameterExtendDefinition) As Boolean
        If IsNothing(item) Then
            Return False
        End If
        Select Case m_strSearchItemBy
            Case "Key"
                If item.Key = m_strItemToSearch Then
                    Return True
                End If
            Case "Name"
                If item.Name = m_strItemToSearch Then
                    Return True
                End If
        End Select

        Return False
    End Function
    ''' <summary>
    ''' Finds the first item with the key and leaves its index in m_intItemIndex (-1 when absent)
    ''' for the caller and GetItem. It also clears m_structItem.
    ''' </summary>
    Private Function ItemExist(ItemKey As MainScreenParametersKeys) As Boolean
        m_structItem = Nothing
        m_strItemToSearch = ItemKey
        m_strSearchItemBy = "Key"
        m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(AddressOf FindItem)
        If m_intItemIndex < 0 Then
            Return False ' NOTHING_FOUND
        End If

        Return True ' ITEM_EXIST
    End Function
    ''' <summary>
    ''' Copies the item at m_intItemIndex into m_structItem and, by default, removes it. The caller
    ''' must insert m_structItem back at the same index, or the item is lost and later indexes
    ''' shift.
    ''' </summary>
    Private Function GetItem(Optional RemoveTheItem As Boolean = True) As Boolean

        m_structItem = m_structListMainScreenParamsDef(m_intItemIndex)

        If RemoveTheItem Then
            m_structListMainScreenParamsDef.RemoveAt(m_intItemIndex)
        End If

        Return True
    End Function

    ''' <summary>
    ''' True only for tables of rows whose screen column is exactly FastMainScreen after trimming.
    ''' </summary>
    Public Function IsFastMainScreenTable(Table As ParameterTable)
        Return m_strListFastMainScreenTables.Contains(Table)
    End Function

    ''' <summary>
    ''' Compares the key's enum name with the stored names, so a key is fast if its row had any
    ''' non-empty screen value.
    ''' </summary>
    Public Function IsFastMainScreenParameter(Parameter As MainScreenParametersKeys)
        Return m_strListFastMainScreenParamsNames.Contains(Parameter.ToString)
    End Function

    ''' <summary>
    ''' Returns the stored list itself, so changes the caller makes alter this object's state.
    ''' </summary>
    Public Function FastMainScreenParameters() As List(Of String)
        Return m_strListFastMainScreenParamsNames
    End Function


    ''' <summary>
    ''' Same as GetItem but on the fast list; m_intItemIndex must hold a fast-list position.
    ''' </summary>
    Private Function GetItemFastMainScreen(Optional RemoveTheItem As Boolean = True) As Boolean

        m_structItem = m_structListFastMainScreenParamsDef(m_intItemIndex)

        If RemoveTheItem Then
            m_structListFastMainScreenParamsDef.RemoveAt(m_intItemIndex)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Under the lock, finds the first main-list item with the key, removes it, changes one field,
    ''' and reinserts it at the same index, keeping positions stable for callers that loop by index.
    ''' A missing key does nothing. Exceptions are reported through WriteErrorToFile.
    ''' </summary>
    Private Sub UpdateItemData(ItemKey As MainScreenParametersKeys, DataToUpdate As MainScreenParameterDefinitionStructMembers, value As Object, srcControllerNumber As Byte)

        SyncLock (m_objSyncLock)
            Try
                If Not ItemExist(ItemKey) Then
                    Exit Sub ' ITEM_NOT_EXIST_IN_LIST
                End If

                GetItem(True)

                Select Case DataToUpdate
                    Case MainScreenParameterDefinitionStructMembers.IndexInGrid
                        m_structItem.IndexInGrid = value
                    Case MainScreenParameterDefinitionStructMembers.DisplayStatus
                        ' Items flagged AllwayDisplay cannot be hidden; a False request is
                        ' ignored, but the item is still reinserted after the Select.
                        If m_structItem.AllwayDisplay And (value = False) Then
                            Exit Select '"Can't change the displaymode for AllwayDispaly member"
                        Else
                            m_structItem.DisplayStatus = value
                        End If
                    Case MainScreenParameterDefinitionStructMembers.value
                        ' Value is indexed by the source controller number, so each controller
                        ' keeps its own value per parameter.
                        m_structItem.Value(srcControllerNumber) = value
                    Case MainScreenParameterDefinitionStructMembers.AllwayDisplay
                        m_structItem.AllwayDisplay = value
                    Case MainScreenParameterDefinitionStructMembers.IsRelevent
                        m_structItem.IsRelevent = value
                    Case MainScreenParameterDefinitionStructMembers.Name
                        m_structItem.Name = value
                End Select

                ' Reinsertion at the same index is what keeps the main list in file order after
                ' each update.
                m_structListMainScreenParamsDef.Insert(m_intItemIndex, m_structItem)

            Catch ex As Exception
                WriteErrorToFile("clsMainScreenParameterManager", "UpdateItemData", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            End Try
        End SyncLock

    End Sub
    ''' <summary>
    ''' Works on the item at m_intItemIndex as set by the caller's loop, without any key search.
    ''' ResetAllParametersValues drives it with that field as its loop variable.
    ''' </summary>
    Private Sub SetMemberDefaultValuesToAllItems(MemberToUpdate As MainScreenParameterDefinitionStructMembers, value As Object, srcControllerNumber As Byte)

        SyncLock (m_objSyncLock)
            GetItem(True)

            Select Case MemberToUpdate
                Case MainScreenParameterDefinitionStructMembers.Name
                    ' Here value is a Lang used to index AllLanguageNames. An empty entry falls
                    ' back to entry 1.
                    If m_structItem.AllLanguageNames(value) <> "" Then
                        m_structItem.Name = m_structItem.AllLanguageNames(value)
                    Else
                        m_structItem.Name = m_structItem.AllLanguageNames(1)
                    End If
                Case MainScreenParameterDefinitionStructMembers.IndexInGrid
                    m_structItem.IndexInGrid = value
                Case MainScreenParameterDefinitionStructMembers.DisplayStatus
                    If m_structItem.AllwayDisplay And (value = False) Then
                        Exit Sub '"Can't change the displaymode for AllwayDispaly member"
                    Else
                        m_structItem.DisplayStatus = value
                    End If
                Case MainScreenParameterDefinitionStructMembers.value
                    m_structItem.Value(srcControllerNumber) = value
                Case MainScreenParameterDefinitionStructMembers.AllwayDisplay
                    m_structItem.AllwayDisplay = value
                Case MainScreenParameterDefinitionStructMembers.IsRelevent
                    m_structItem.IsRelevent = value
            End Select

            m_structListMainScreenParamsDef.Insert(m_intItemIndex, m_structItem)
        End SyncLock


    End Sub

    ''' <summary>
    ''' Same as SetMemberDefaultValuesToAllItems but for the fast list, with m_intItemIndex as the
    ''' fast-list position.
    ''' </summary>
    Private Sub SetMemberDefaultValuesToAllFastMainScreenItems(MemberToUpdate As MainScreenParameterDefinitionStructMembers, value As Object, srcControllerNumber As Byte)

        SyncLock (m_objSyncLock)
            GetItemFastMainScreen(True)

            Select Case MemberToUpdate
                Case MainScreenParameterDefinitionStructMembers.Name
                    If m_structItem.AllLanguageNames(value) <> "" Then
                        m_structItem.Name = m_structItem.AllLanguageNames(value)
                    Else
                        m_structItem.Name = m_structItem.AllLanguageNames(1)
                    End If
                Case MainScreenParameterDefinitionStructMembers.IndexInGrid
                    m_structItem.IndexInGrid = value
                Case MainScreenParameterDefinitionStructMembers.DisplayStatus
                    If m_structItem.AllwayDisplay And (value = False) Then
                        Exit Sub '"Can't change the displaymode for AllwayDispaly member"
                    Else
                        m_structItem.DisplayStatus = value
                    End If
                Case MainScreenParameterDefinitionStructMembers.value
                    m_structItem.Value(srcControllerNumber) = value
                Case MainScreenParameterDefinitionStructMembers.AllwayDisplay
                    m_structItem.AllwayDisplay = value
                Case MainScreenParameterDefinitionStructMembers.IsRelevent
                    m_structItem.IsRelevent = value
            End Select

            m_structListFastMainScreenParamsDef.Insert(m_intItemIndex, m_structItem)
        End SyncLock


    End Sub

    ''' <summary>
    ''' Tokens used in each row's relevance string. The negative values name the groups built above;
    ''' other values are compared numerically with the controller type.
    ''' </summary>
    Public Enum RelevencyTypes
        ALL = -1
        ALL_P = -2
        AC = -3
        ALL_PP = -4
        ALL_NEW_PLATINUMS = -5
        ALL_NEW_PLATINUMS_WITHOUT_LAYERS = -6
        ALL_BREEDER_PLATINUMS = -7
        ''' <summary>
        ''' These numbers are matched against the numeric value of ControllerType, so both enums
        ''' must give a device the same number.
        ''' </summary>
        AC2000_PIG = 1
        AC2000_BROILER = 2
        AC2000_BREEDER = 3
        AC2000_HP_BROILER = 8
        AC2000_PLUS_BREEDER = 30
        AC2000_PLUS_BROILER = 31
        AC2000_PLUS_PIG = 32
        PLATINUM_PRO = 20
        PLATINUM_PLUS = 23
        PLATINUM_2_82 = 28
        PLATINUM_PIGS = 46
        SMART = 61
        RFS6 = 5
        RSW2 = 4
        PIGGUARD = 7

        VIRTUAL_CONTROLS_TYPES_START = 1000
        ''' <summary>
        ''' Unnumbered members count up from here: 1101 to 1120 for the platinum variants, then the
        ''' explicit end marker 1121.
        ''' </summary>
        VIRTUAL_PLATINUM_CONTROLS_START = 1100
            PLATINUM_PLUS_BROILER_PRECISION
            PLATINUM_PLUS_BREEDER_PRECISION
            PLATINUM_PLUS_AC2000_3G_PRECISION
            PLATINUM_PLUS_PRO_BROILER_PRECISION
            PLATINUM_PLUS_PRO_TOUCH_PRECISION
            PLATINUM_PLUS_PIGS_PRECISION
            PLATINUM_PLUS_LAYERS_PRECISION
            PLATINUM_PLUS_BROILER_STANDARD
            PLATINUM_PLUS_BREEDER_STANDARD
            PLATINUM_PLUS_AC2000_3G_STANDARD
            PLATINUM_PLUS_PRO_BROILER_STANDARD
            PLATINUM_PLUS_PRO_TOUCH_STANDARD
            PLATINUM_PLUS_PRO_BREEDER_STANDARD
            PLATINUM_PLUS_PIGS_STANDARD
            PLATINUM_PLUS_PRO_LAYER_PRECISION
            PLATINUM_PLUS_PRO_BREEDER_PRECISION
            PLATINUM_PLUS_PRO_PIGS_PRECISION
            PLATINUM_PLUS_LAYERS_STANDARD
            PLATINUM_PLUS_PRO_LAYERS_STANDARD
            PLATINUM_PLUS_PRO_PIGS_STANDARD
        VIRTUAL_PLATINUM_CONTROLS_END = 1121

        ''' <summary>
        ''' RFS6_SINGLE_LINE and RFS6_MULTI_LINE become 1123 and 1124.
        ''' </summary>
        VIRTUAL_RFS6_CONTROLS_START = 1122
            RFS6_SINGLE_LINE
            RFS6_MULTI_LINE
        VIRTUAL_RFS6_CONTROLS_END = 1125

        VIRTUAL_CONTROLS_TYPES_END = 1126

    End Enum

    ''' <summary>
    ''' Returns the live list, which UpdateItemsGridIndex clears and refills, so held references see
    ''' the new contents.
    ''' </summary>
    Public ReadOnly Property DisplayedItemsKeys() As List(Of MainScreenParametersKeys)
        Get
            Return m_enumListDisplayedItemsKeys
        End Get
    End Property

    Public ReadOnly Property FastMainScreenDisplayedItemsKeys() As List(Of MainScreenParametersKeys)
        Get
            Return m_enumListFastMainScreenDisplayedItemsKeys
        End Get
    End Property

    ''' <summary>
    ''' Default property: obj(key) reads the fast-screen row or -1. A set is ignored when the key
    ''' already has a row; call ClearItemFastMainScreenRowIndex first to change it.
    ''' </summary>
    Default Public Property FastMainScreenItemRowIndex(ParameterKey As String) As Integer
        Get
            If Not m_intListFastMainScreenItemsRowsIndexes.ContainsKey(ParameterKey) Then
                Return -1
            End If
            Return m_intListFastMainScreenItemsRowsIndexes(ParameterKey)
        End Get
        Set(value As Integer)

            If Not m_intListFastMainScreenItemsRowsIndexes.ContainsKey(ParameterKey) Then
                m_intListFastMainScreenItemsRowsIndexes.Add(ParameterKey, value)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Same rule as the fast version: -1 when absent, first assignment wins, clear with
    ''' ClearItemMainScreenRowIndex.
    ''' </summary>
    Public Property MainScreenItemRowIndex(ParameterKey As String) As Integer
        Get
            If Not m_intListMainScreenItemsRowsIndexes.ContainsKey(ParameterKey) Then
                Return -1
            End If
            Return m_intListMainScreenItemsRowsIndexes(ParameterKey)
        End Get
        Set(value As Integer)

            If Not m_intListMainScreenItemsRowsIndexes.ContainsKey(ParameterKey) Then
                m_intListMainScreenItemsRowsIndexes.Add(ParameterKey, value)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Keys are ParameterTable names seen during loading. An unknown name throws
    ''' KeyNotFoundException, and the returned list is the stored one.
    ''' </summary>
    Public Function GetTableItems(Table As String) As List(Of String)
        Return m_dicTablesItems(Table)
    End Function

    ''' <summary>
    ''' Same search as ItemExist but keeps m_structItem; -1 means the key is not in the main list.
    ''' </summary>
    Public Function GetItemIndex(ItemKey As MainScreenParametersKeys) As Integer

        m_strItemToSearch = ItemKey
        m_strSearchItemBy = "Key"
        m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(AddressOf FindItem)
        If m_intItemIndex < 0 Then
            Return -1
        End If

        Return m_intItemIndex

    End Function
    ''' <summary>
    ''' Returns the value stored for that controller number, or "" when the key is not loaded.
    ''' </summary>
    Public Function GetItemValueByKey(ItemKey As MainScreenParametersKeys, srcControllerNumber As Byte) As Object
        If ItemExist(ItemKey) Then
            Return m_structListMainScreenParamsDef(m_intItemIndex).Value(srcControllerNumber)
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Reads Value on the stored object by late binding; a plain number (RSW2's silos and daily
    ''' feeds, which the caller scales by the shared silo capacity) is the value itself. Any
    ''' failure, including a plain "" left by a reset, returns "".
    ''' </summary>
    Public Function GetSiloValueByKey(ItemKey As MainScreenParametersKeys, srcControllerNumber As Byte) As Object
        If ItemExist(ItemKey) Then
            Try
                Dim objValue As Object = m_structListMainScreenParamsDef(m_intItemIndex).Value(srcControllerNumber)
                If IsNumeric(objValue) Then Return objValue
                Return objValue.Value
            Catch ex As Exception
                Return ""
            End Try
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Reads MaxValue by late binding without a Try, so a stored plain number or "" throws to the
    ''' caller.
    ''' </summary>
    Public Function GetSiloMaxValueByKey(ItemKey As MainScreenParametersKeys, srcControllerNumber As Byte) As Object
        If ItemExist(ItemKey) Then
            Return m_structListMainScreenParamsDef(m_intItemIndex).Value(srcControllerNumber).MaxValue
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Looks up the name in the requested language by Lang value. An empty or null entry falls back
    ''' to the current Name, and an index out of range returns "".
    ''' </summary>
    Public Function GetItemNameByKey(ItemKey As MainScreenParametersKeys, SelectedLanguage As Lang) As String
        Dim res As Object
        Try
            m_strItemToSearch = ItemKey
            m_strSearchItemBy = "Key"
            m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(AddressOf FindItem)
            If m_intItemIndex < 0 Then
                Return "" 'NOTHING_FOUND
            End If

            res = m_structListMainScreenParamsDef(m_intItemIndex).AllLanguageNames(SelectedLanguage)
            ' Name is the load-time display-language name unless UpdateItemData or a Name reset
            ' changed it.
            If String.IsNullOrEmpty(res) Then
                Return m_structListMainScreenParamsDef(m_intItemIndex).Name
            Else
                Return res
            End If

        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the enum member name, for example "UT_Text", or "" when the key is missing.
    ''' </summary>
    Public Function GetItemUnitTypeByKey(ItemKey As MainScreenParametersKeys) As String
        Try
            m_strItemToSearch = ItemKey
            m_strSearchItemBy = "Key"
            m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(AddressOf FindItem)
            If m_intItemIndex < 0 Then
                Return "" 'NOTHING_FOUND
            End If

            Return m_structListMainScreenParamsDef(m_intItemIndex).UnitType.ToString

        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Indexes the main list directly, without bounds checks; the index is a list position, not
    ''' IndexInGrid.
    ''' </summary>
    Public Function GetItemDisplayStatusByIndex(ItemIndex As Integer) As Boolean
        Return m_structListMainScreenParamsDef(ItemIndex).DisplayStatus
    End Function
    Public Function ItemRelevant(ItemKey As MainScreenParametersKeys) As Boolean
        If Not ItemExist(ItemKey) Then
            Return False
        End If

        Return m_structListMainScreenParamsDef(m_intItemIndex).IsRelevent
    End Function

    ''' <summary>
    ''' A missing key also returns General, so the result cannot tell a missing key from a General
    ''' row.
    ''' </summary>
    Public Function ItemTable(ItemKey As MainScreenParametersKeys) As ParameterTable
        If Not ItemExist(ItemKey) Then
            Return ParameterTable.General
        End If
        Return m_structListMainScreenParamsDef(m_intItemIndex).Table
    End Function

    ''' <summary>
    ''' The return type is String, so a missing key yields the text "False".
    ''' </summary>
    Public Function ItemCategory(ItemKey As MainScreenParametersKeys) As String
        If Not ItemExist(ItemKey) Then
            Return False
        End If

        Return m_structListMainScreenParamsDef(m_intItemIndex).Category
    End Function

    ''' <summary>
    ''' Position is returned as its text form; a missing key yields "False".
    ''' </summary>
    Public Function ItemPosition(ItemKey As MainScreenParametersKeys) As String
        If Not ItemExist(ItemKey) Then
            Return False
        End If

        Return m_structListMainScreenParamsDef(m_intItemIndex).Position
    End Function

    Public Sub UpdateItemValueByKey(ItemKey As MainScreenParametersKeys, value As Object, srcControllerNumber As Byte)
        UpdateItemData(ItemKey, MainScreenParameterDefinitionStructMembers.value, value, srcControllerNumber)
    End Sub

    ''' <summary>
    ''' Display indexes count up across both lists. Example: three shown relevant main items get 0,
    ''' 1 and 2, and the first shown fast item gets 3. All four key lists are rebuilt, so run this
    ''' after relevance or display flags change.
    ''' </summary>
    Public Sub UpdateItemsGridIndex()
        Dim CurrentIndex As Integer = 0
        Dim i As Integer
        Dim ItemKey As MainScreenParametersKeys

        m_enumListDisplayedItemsKeys.Clear()
        m_enumListFastMainScreenDisplayedItemsKeys.Clear()
        m_enumListRelevantItemsKeys.Clear()
        m_enumListFastMainScreenRelevantItemsKeys.Clear()

        For i = 0 To m_structListMainScreenParamsDef.Count - 1
            If m_structListMainScreenParamsDef(i).DisplayStatus And m_structListMainScreenParamsDef(i).IsRelevent Then
                ItemKey = m_structListMainScreenParamsDef(i).Key
                m_enumListDisplayedItemsKeys.Add(ItemKey)
                ' UpdateItemData removes and reinserts at the same position, so index i still
                ' points at this item.
                UpdateItemData(ItemKey, MainScreenParameterDefinitionStructMembers.IndexInGrid, CurrentIndex, 0)
                CurrentIndex += 1
            End If
            If m_structListMainScreenParamsDef(i).IsRelevent Then
                m_enumListRelevantItemsKeys.Add(m_structListMainScreenParamsDef(i).Key)
            End If

        Next

        ' UpdateItemData searches only the main list, so each fast-list index is written onto the
        ' main-list item with the same key, overwriting the index it got in the first loop.
        For i = 0 To m_structListFastMainScreenParamsDef.Count - 1
            If m_structListFastMainScreenParamsDef(i).DisplayStatus And m_structListFastMainScreenParamsDef(i).IsRelevent Then
                ItemKey = m_structListFastMainScreenParamsDef(i).Key
                m_enumListFastMainScreenDisplayedItemsKeys.Add(ItemKey)
                UpdateItemData(ItemKey, MainScreenParameterDefinitionStructMembers.IndexInGrid, CurrentIndex, 0)
                CurrentIndex += 1
            End If
            If m_structListFastMainScreenParamsDef(i).IsRelevent Then
                m_enumListFastMainScreenRelevantItemsKeys.Add(m_structListFastMainScreenParamsDef(i).Key)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Stores "" as this controller's value on every main item. Using m_intItemIndex as the loop
    ''' variable is how SetMemberDefaultValuesToAllItems knows which item to change.
    ''' </summary>
    Public Sub ResetAllParametersValues(srcControllerNumber As Byte)

        For m_intItemIndex = 0 To m_structListMainScreenParamsDef.Count - 1
            SetMemberDefaultValuesToAllItems(MainScreenParameterDefinitionStructMembers.value, "", srcControllerNumber)
        Next

    End Sub
    ''' <summary>
    ''' Same reset for the fast list, through SetMemberDefaultValuesToAllFastMainScreenItems.
    ''' </summary>
    Public Sub ResetAllFastMainScreenParametersValues(srcControllerNumber As Byte)

        For m_intItemIndex = 0 To m_structListFastMainScreenParamsDef.Count - 1
            SetMemberDefaultValuesToAllFastMainScreenItems(MainScreenParameterDefinitionStructMembers.value, "", srcControllerNumber)
        Next

    End Sub

    ''' <summary>
    ''' Removes only the first main-list item with the key. The fast list, the name lists and the
    ''' table dictionary keep it.
    ''' </summary>
    Public Sub RemoveItem(ItemKey As MainScreenParametersKeys)
        m_intItemIndex = GetItemIndex(ItemKey)
        If m_intItemIndex > -1 Then
            m_structListMainScreenParamsDef.RemoveAt(m_intItemIndex)
        End If
    End Sub

    ''' <summary>
    ''' Removing the entry lets the next MainScreenItemRowIndex assignment take effect.
    ''' </summary>
    Public Sub ClearItemMainScreenRowIndex(Key As MainScreenParametersKeys)
        m_intListMainScreenItemsRowsIndexes.Remove(Key.ToString)
    End Sub

    Public Sub ClearItemFastMainScreenRowIndex(Key As MainScreenParametersKeys)
        m_intListFastMainScreenItemsRowsIndexes.Remove(Key.ToString)
    End Sub

    ''' <summary>
    ''' Parses "[type;type;...],[ver;ver;...]" and returns True at the first type token that matches
    ''' the current controller. Group tokens ALL, ALL_P, ALL_PP, ALL_BREEDER_PLATINUMS,
    ''' ALL_NEW_PLATINUMS and ALL_NEW_PLATINUMS_WITHOUT_LAYERS skip the version check. AC, PIGGUARD
    ''' and single types must also pass CheckVersion with the version entry at the same position.
    ''' </summary>
    Private Function ParameterReleventForDisplay(_Relevency As String) As Boolean

        Dim ReleventTypes() As String
        Dim _TempBuffer As RelevencyTypes
        Dim i As Integer
        Dim _Screen As String
        Dim Row As String

        ' "#" or an empty relevance cell means the row never applies to any controller.
        If _Relevency = "#" Or _Relevency = "" Then
            Return False
        End If

        ' Both parts are required; text without a comma throws here, and LoadControllerType logs
        ' the row and treats it as not relevant.
        Row = _Relevency.Split(",")(0)
        _Screen = _Relevency.Split(",")(1)

        Row = Row.Replace("[", "").Replace("]", "")
        _Screen = _Screen.Replace("[", "").Replace("]", "")

        ReleventTypes = Row.Split(";")

        For i = 0 To ReleventTypes.Length - 1

            Dim strtmp As String = ReleventTypes(i).Replace(Chr(34), "")

            Try
                ' Names and numeric strings both parse. An unknown token is logged and skipped, so
                ' the remaining tokens still count.
                _TempBuffer = [Enum].Parse(_TempBuffer.GetType, strtmp)
            Catch ex As Exception
                WriteErrorToFile("clsMainScreenParameterManager", "ParameterReleventForDisplay", 0, 0, $"ReleventTypes(i): {ReleventTypes(i)}, i = {i}", 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
                Continue For
            End Try

            Select Case _TempBuffer
                Case RelevencyTypes.ALL
                    Return True
                Case RelevencyTypes.ALL_P
                    ' The controller type's numeric value is tested against the group, so a
                    ' controller passes if its number is in the group.
                    If ALL_PLATINUMS.Contains(Val(m_enumControllerType)) Then
                        Return True
                    Else
                        Continue For
                    End If
                Case RelevencyTypes.ALL_PP

                    If ALL_PP.Contains(Val(m_enumControllerType)) Then
                        Return True
                    Else
                        Continue For
                    End If
                Case RelevencyTypes.ALL_BREEDER_PLATINUMS
                    If ALL_BREEDER_PLATINUMS.Contains(Val(m_enumControllerType)) Then
                        Return True
                    Else
                        Continue For
                    End If
                Case RelevencyTypes.ALL_NEW_PLATINUMS
                    If ALL_NEW_PLATINUMS.Contains(Val(m_enumControllerType)) Then
                        Return True
                    Else
                        Continue For
                    End If
                Case RelevencyTypes.ALL_NEW_PLATINUMS_WITHOUT_LAYERS
                    If ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Contains(Val(m_enumControllerType)) Then
                        Return True
                    Else
                        Continue For
                    End If
                ' Example: "[AC;PLATINUM_PLUS],[3.1;xx]" on an AC2000_PIG at 3.0.0 checks entry 0,
                ' "3.1". Minor 0 is below 1, so it fails; the token PLATINUM_PLUS (23) does not
                ' equal 1, so the row is not relevant.
                Case RelevencyTypes.AC
                    If ALL_AC.Contains(Val(m_enumControllerType)) Then
                        If _Screen = "" Then ' it should be[0,0,0,xx]not here !!
                            Return True
                        ElseIf CheckVersion(i, _Screen) Then
                            Return True
                        Else
                            Continue For
                        End If
                    Else
                        Continue For
                    End If
                ' This case does not compare the controller type, so the token passes for any
                ' controller whose version passes its entry.
                Case RelevencyTypes.PIGGUARD
                    If _Screen = "" Then ' it should be[0,0,0,xx]not here !!
                        Return True
                    ElseIf CheckVersion(i, _Screen) Then
                        Return True
                    Else
                        Continue For
                    End If

                Case Else
                    ' A single type matches by number, for example token PLATINUM_PRO (20) against
                    ' a controller type worth 20.
                    If Val(_TempBuffer) = Val(m_enumControllerType) Then
                        If _Screen = "" Then ' it should be[0,0,0,xx]not here !!
                            Return True
                        ElseIf CheckVersion(i, _Screen) Then
                            Return True
                        Else
                            Continue For
                        End If
                    Else
                        Continue For
                    End If
            End Select

        Next

        ' No token matched, including when every token failed to parse.
        Return False

    End Function

    ''' <summary>
    ''' Worked example with controller 5.3.2: "xx", "5.xx" and "4.9" pass. "5.2" passes because 5 ≥ 5
    ''' and 3 ≥ 2. "5.2.2" passes, but "5.2.1" fails because a given revision must match exactly.
    ''' m_intControllerVersion must already be filled by LoadControllerType. If the version list has
    ''' fewer entries than the type list, reading entry index throws. Val("") is 0.
    ''' </summary>
    Private Function CheckVersion(index As Integer, VersionsParts As String) As Boolean

        '_ONE_VERSIONS_PARTS has the following structure: [ovp,ovp,ovp[ovp]]
        '"ovp" structure is: xx.xx.xx (where "xx" is a number or a group of numbers or "xx")
        Dim AllVersions() As String = VersionsParts.Split(";")

        ' The type token's position i selects the version entry, so the versions part needs at
        ' least i+1 entries or this indexing throws.
        If AllVersions(index) = "xx" Then
            Return True
        End If

        ' Each entry other than "xx" needs at least "major.minor"; a bare "5" throws when
        ' VersionSplit(MINOR) is read.
        Dim VersionSplit() As String = AllVersions(index).Split(".")

        ' A controller major below the required major fails at once.
        If m_intControllerVersion(MAJOR) >= Val(VersionSplit(MAJOR)) Then
            ' A higher major, or a minor of "xx", passes without looking further.
            If VersionSplit(MINOR) = "xx" OrElse m_intControllerVersion(MAJOR) > Val(VersionSplit(MAJOR)) Then
                Return True
            Else
                ' Reached only when the majors are equal; the minor must be at least the required
                ' one.
                If m_intControllerVersion(MINOR) >= Val(VersionSplit(MINOR)) Then
                    ' A two-part entry such as "5.2" does not check the revision.
                    If VersionSplit.Length > REVISION Then
                        If VersionSplit(REVISION) = "xx" Then
                            Return True
                        Else
                            If m_intControllerVersion(REVISION) = Val(VersionSplit(REVISION)) Then
                                Return True
                            Else
                                Return False
                            End If
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return False
                End If
            End If
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Returns the header's position, or -1 when no field matches exactly, including by case.
    ''' </summary>
    Private Function FindColumnNumber(fields As String(), ColumnName As String) As Int16
        Return [Array].IndexOf(fields, ColumnName)
    End Function
    ''' <summary>
    ''' Requires m_intParameterTableColumn to be set already. It also sets the relevance column,
    ''' which stays -1 if the "ParameterRelevent" header is absent.
    ''' </summary>
    Private Sub SetMetaDataColumnsRefernce(fields As String())
        m_intReleventInfoColumn = FindColumnNumber(fields, "ParameterRelevent")

        ' The meta-data starts from Column = m_intParameterTableColumn
        For i As Integer = m_intParameterTableColumn To fields.Length - 1
            ' Dictionary.Add throws on a repeated index, so this map is built only once, from the
            ' constructor's load.
            m_strListMetaDataColumn.Add(i, fields(i))
        Next
    End Sub

    ''' <summary>
    ''' Deserializes the ParameterTable cell as JSON into the passed metadata. Empty, "#" and
    ''' failing cells leave it as it was.
    ''' </summary>
    Private Sub SetParameterMetaData(fields As String(), ByRef MetaDataStruct As FieldMetaData)
        Dim _Table As String
        Try
            _Table = fields(m_intParameterTableColumn)
            If _Table <> "" And _Table <> "#" Then
                MetaDataStruct = m_objSerializer.Deserialize(Of FieldMetaData)(_Table)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Must run after construction and before reading the displayed or relevant key lists. It
    ''' records the type and version, decides relevance for every main item, writes IsRelevent back
    ''' through UpdateItemData, and rebuilds the grid lists.
    ''' </summary>
    Public Sub LoadControllerType(TypeToLoad As ControllerInfo)
        Dim ParametersToDisplay As List(Of Integer) = New List(Of Integer)
        Dim ParametersNotRelevents As List(Of MainScreenParametersKeys) = New List(Of MainScreenParametersKeys)

        Try
            m_enumControllerType = TypeToLoad.ControllerType
            ' The list is rebuilt on each call, so CheckVersion always sees only the latest
            ' controller's version.
            m_intControllerVersion.Clear()
            m_intControllerVersion.Add(TypeToLoad.ControllerVersionMajor)
            m_intControllerVersion.Add(TypeToLoad.ControllerVersionMinor)
            m_intControllerVersion.Add(TypeToLoad.ControllerVersionRevision)

            For i = 0 To m_structListMainScreenParamsDef.Count - 1
                Try
                    ' Keys are stored as integers and each is added once, so a key appearing on
                    ' several rows is relevant if any of its rows passes.
                    If ParameterReleventForDisplay(m_structListMainScreenParamsDef(i).ReleventInfo) Then
                        If Not ParametersToDisplay.Contains(m_structListMainScreenParamsDef(i).Key) Then
                            ParametersToDisplay.Add(m_structListMainScreenParamsDef(i).Key)
                        End If
                    End If
                Catch ex As Exception
                    ' An exception while checking a row is logged, and that key is treated as not
                    ' relevant unless another row with the same key passed.
                    WriteErrorToFile("clsMainScreenParameterManager", "LoadControllerType", 0, 0, "While checking " & m_structListMainScreenParamsDef(i).Key & " (key info: " & m_structListMainScreenParamsDef(i).ReleventInfo & "):" & vbCrLf & ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
                End Try
            Next

            ' Every key not collected above is marked not relevant, so each main-list key ends up
            ' in exactly one of the two lists.
            For i = 0 To m_structListMainScreenParamsDef.Count - 1
                If Not ParametersToDisplay.Contains(m_structListMainScreenParamsDef(i).Key) Then
                    ParametersNotRelevents.Add(m_structListMainScreenParamsDef(i).Key)
                End If
            Next

            ' UpdateItemData changes only the first main-list item with each key.
            For i = 0 To ParametersToDisplay.Count - 1
                UpdateItemData(CType(ParametersToDisplay(i), MainScreenParametersKeys), MainScreenParameterDefinitionStructMembers.IsRelevent, True, 0)
            Next
            For i = 0 To ParametersNotRelevents.Count - 1
                UpdateItemData(ParametersNotRelevents(i), MainScreenParameterDefinitionStructMembers.IsRelevent, False, 0)
            Next

            ' Rebuilds the displayed and relevant key lists and grid indexes from the new
            ' relevance flags.
            UpdateItemsGridIndex()

        Catch ex As Exception
            WriteErrorToFile("clsMainScreenParameterManager", "LoadControllerType", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)

        End Try

    End Sub

End Class
