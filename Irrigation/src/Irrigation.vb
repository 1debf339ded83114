' Defines which sensor-log history items are recorded and turns raw logged numbers into display
' values. Each item travels to and from the controller as two bytes, a group code then a selection
' flag, packed into one setup record. InitializeTable sizes that record and builds one DB column
' per item name, and ReadData fetches it. CopyData on Receive then fills a name-keyed definition
' list, three parallel lists of the selected items and a single DB row. The grid is filled from
' that row, UpdateStruct writes edits back into the definitions, and CopyData on Transmit sends
' them. The convertor properties only reach the selected-item copies that exist when they are set.
Option Explicit On
Option Compare Binary
Imports Microsoft.Win32
Imports DalnoMex
Imports DevicesGroupsManager
Imports ControllerConfiguration
#Region "History view items definition"


#Region "SensorsLogHistoryPropertyTable"
Public Class SensorsLogHistoryPropertyTable
    Inherits SolnoLio.HistoryPropertyBaseTable
    ''' <summary>
    ''' Binds this property table to command 196 and the table name the base class uses for it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 196 'cTable.HISTORY_PROPERTY_TABLES_COMMANDS.SENSOR_LOG_HISTORY_PROPERTY_READ
        m_strTableName = "SensorsLogHistoryTableProperty"
    End Sub
End Class
#End Region
#Region "Structure"

''' <summary>
''' Describes one history item and converts a raw logged number through the divider and convertor
''' chosen for its group.
''' </summary>
Public Structure SensorsLogItemsDefinition_Struct
    Public ItemSelected As YES_NO
    Public ItemLanguageName As String
    Public ItemName As String
    Public ItemTypeGroup As HISTORY_VIEW_ITEMS_GROUP
    ''' <summary>
    ''' Kept as Object so one field can hold either a Double or an Integer divider; the division in
    ''' Value yields a Double either way.
    ''' </summary>
    Private Divider As Object
    Private Convertor As ValueConvertor
    Private itemValue As Object
    ''' <summary>
    ''' The raw value that means no reading; Value turns it into "---" before any scaling.
    ''' </summary>
    Private NAValue As Integer
    ''' <summary>
    ''' This is a structure, so calling this on a copy taken from a list changes only that copy;
    ''' callers must store the copy back.
    ''' </summary>
    Public Sub SetConvertor(ByVal PointerToConvertor As ValueConvertor)
        Convertor = PointerToConvertor
    End Sub
    ''' <summary>
    ''' Must run after ItemTypeGroup is set, since it reads the group. Example: TEMPERATURE gets
    ''' divider 100, so a raw 2537 later shows as 25.37, and a raw 10000 shows as "---". Groups that
    ''' reach Case Else keep their earlier NAValue, which is 0 in a fresh structure.
    ''' </summary>
    Public Sub SetDivider()
        Select Case ItemTypeGroup
            Case HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE, HISTORY_VIEW_ITEMS_GROUP.EC, HISTORY_VIEW_ITEMS_GROUP.PH
                Divider = 100.0R '4 bytes - temperature and ec and pH
                NAValue = 10000 ' 100.00
            Case HISTORY_VIEW_ITEMS_GROUP.HUMIDITY
                Divider = 10.0R ' 4 bytes for humidity
                NAValue = -100
            Case HISTORY_VIEW_ITEMS_GROUP.PRESSURE
                NAValue = 1010
                Divider = 1 ' 4 bytes for pressure
            Case HISTORY_VIEW_ITEMS_GROUP.WATER
                Divider = 10 ' for ok flag
                NAValue = -1
            Case HISTORY_VIEW_ITEMS_GROUP.VPD
                Divider = 100.0R
                NAValue = -1
            Case HISTORY_VIEW_ITEMS_GROUP.WIND_SPEED ' 1 dot after . after dividing in 100
                Divider = 100
                NAValue = -1
            Case HISTORY_VIEW_ITEMS_GROUP.WIND_DIRECTION
                Divider = 10
                NAValue = -1
            Case HISTORY_VIEW_ITEMS_GROUP.STATUS
                Divider = 1 ' no divider
                NAValue = -1
            Case HISTORY_VIEW_ITEMS_GROUP.RAIN
                Divider = 10
                NAValue = -1
            Case HISTORY_VIEW_ITEMS_GROUP.NUMBER
                Divider = 1 ' no divider
                NAValue = -1
            Case HISTORY_VIEW_ITEMS_GROUP.RADIATION
                Divider = 10
                NAValue = -10
            Case Else
                Divider = 1
        End Select
    End Sub
    Public Property Value() As Object
        Get
            Return itemValue
        End Get
        Set(ByVal value As Object)
            ' The no-reading check compares the raw value before division. HISTORY_TIME is exempt,
            ' so a time equal to NAValue is still scaled and converted.
            If value = NAValue And ItemName <> "HISTORY_TIME" Then
                itemValue = "---"
                Return

            End If

            If Convertor Is Nothing Then
                itemValue = value / Divider

            Else
                ' The convertor sees the already divided value, not the raw one.
                itemValue = Convertor(value / Divider)

            End If
            ' Formatting runs on the divided or converted result. Example: HUMIDITY raw 653 / 10 =
            ' 65.3, formatted to one decimal; WATER raw 30 / 10 = 3, formatted as the string "3".
            Select Case ItemTypeGroup
                Case HISTORY_VIEW_ITEMS_GROUP.HUMIDITY, HISTORY_VIEW_ITEMS_GROUP.VPD, HISTORY_VIEW_ITEMS_GROUP.WIND_SPEED
                    itemValue = FormatNumber(CDbl(itemValue), 1)


                Case HISTORY_VIEW_ITEMS_GROUP.WATER
                    itemValue = String.Format("{0:0}", Val(itemValue))

                Case Else


            End Select


        End Set

    End Property


End Structure
#End Region

#Region "HistoryViewItemDefinitionTable"
''' <summary>
''' Keeps the full set of item definitions keyed by item name, plus separate lists of only the
''' selected items in the order they were received.
''' </summary>
Public Class HistoryViewItemsDefinition
    Inherits cIrrigationHistoryTable
    ''' <summary>
    ''' Holds every item, selected or not. CopyData_ForTransmit and UpdateStruct look items up here
    ''' by the names in m_listStrHistoryViewItems, so every such name needs an entry.
    ''' </summary>
    Private m_objHistoryViewItemsDefinition As New SortedList(Of String, SensorsLogItemsDefinition_Struct)
    ''' <summary>
    ''' This list and the two name lists below are filled together in CopyData_ForReceive, so the
    ''' same index refers to the same item in all three.
    ''' </summary>
    Private m_objHistoryViewSelectedItems As List(Of SensorsLogItemsDefinition_Struct) = New List(Of SensorsLogItemsDefinition_Struct)
    Private m_strHistoryViewSelectedItemsNames As List(Of String) = New List(Of String)
    Private m_strHistoryViewSelectedItemsLanguageNames As List(Of String) = New List(Of String)


    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        select_last_row = True
        ' Command 36, noted as 32 plus the 4 no-reply demand mask.
        m_intTableCommandID = 36 '  32 + 4 CommandMaskNoReply.Demand
    End Sub
    ''' <summary>
    ''' Indexes the selected items only, in received order, not the full definition list.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As SensorsLogItemsDefinition_Struct
        Get
            Return m_objHistoryViewSelectedItems(index)
        End Get
        Set(ByVal Value As SensorsLogItemsDefinition_Struct)
        End Set
    End Property

    ''' <summary>
    ''' Storing a table reloads the definitions from its first row through ConvertDBToDataStructure;
    ''' storing Nothing leaves the table and the definitions unchanged.
    ''' </summary>
    Public Overrides Property TableDB() As System.Data.DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As System.Data.DataTable)
            If value Is Nothing Then
                Return
            End If
            MyBase.TableDB = value
            ConvertDBToDataStructure()
        End Set
    End Property

    Public ReadOnly Property SelectedItemsDefinitionList() As List(Of SensorsLogItemsDefinition_Struct)
        Get
            Return m_objHistoryViewSelectedItems
        End Get

    End Property
    ''' <summary>
    ''' With forDisplay the language tokens are returned, otherwise the raw item names. Both are the
    ''' live lists, ordered like SelectedItemsDefinitionList.
    ''' </summary>
    Public ReadOnly Property SelectedItemsNamseList(Optional ByVal forDisplay As Boolean = False) As List(Of String)
        Get
            If forDisplay = True Then
                Return m_strHistoryViewSelectedItemsLanguageNames

            End If
            Return m_strHistoryViewSelectedItemsNames

        End Get

    End Property
    ''' <summary>
    ''' Gives every selected TEMPERATURE item this convertor. The copy is taken out, changed, then
    ''' removed and reinserted at the same index because the elements are structures. Only the
    ''' selected list is touched, and the next receive rebuilds it without convertors, so this has
    ''' to be set again after each receive.
    ''' </summary>
    Public WriteOnly Property TempConvertor() As ValueConvertor
        Set(ByVal value As ValueConvertor)
            Dim m_objHistoryRecordTmp As SensorsLogItemsDefinition_Struct
            Dim grp As HISTORY_VIEW_ITEMS_GROUP

            For intTempIndex As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                grp = m_objHistoryViewSelectedItems(intTempIndex).ItemTypeGroup
                If grp = HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE Then
                    m_objHistoryRecordTmp = m_objHistoryViewSelectedItems(intTempIndex)
                    m_objHistoryRecordTmp.SetConvertor(value)
                    m_objHistoryViewSelectedItems.RemoveAt(intTempIndex)
                    m_objHistoryViewSelectedItems.Insert(intTempIndex, m_objHistoryRecordTmp)
                End If

            Next
        End Set
    End Property
    ''' <summary>
    ''' Same copy-and-replace pattern as TempConvertor, for items in the TIME group.
    ''' </summary>
    Public WriteOnly Property TimeConvertor() As ValueConvertor
        Set(ByVal value As ValueConvertor)
            Dim m_objHistoryRecordTmp As SensorsLogItemsDefinition_Struct
            Dim grp As HISTORY_VIEW_ITEMS_GROUP
            For intTempIndex As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                grp = m_objHistoryViewSelectedItems(intTempIndex).ItemTypeGroup
                If grp = HISTORY_VIEW_ITEMS_GROUP.TIME Then
                    m_objHistoryRecordTmp = m_objHistoryViewSelectedItems(intTempIndex)
                    m_objHistoryRecordTmp.SetConvertor(value)
                    m_objHistoryViewSelectedItems.RemoveAt(intTempIndex)
                    m_objHistoryViewSelectedItems.Insert(intTempIndex, m_objHistoryRecordTmp)
                End If

            Next
        End Set
    End Property
    ''' <summary>
    ''' Same copy-and-replace pattern, for WIND_SPEED items; their Value output is still rounded to
    ''' one decimal after conversion.
    ''' </summary>
    Public WriteOnly Property WIND_SPEEDConvertor() As ValueConvertor
        Set(ByVal value As ValueConvertor)
            Dim m_objHistoryRecordTmp As SensorsLogItemsDefinition_Struct
            Dim grp As HISTORY_VIEW_ITEMS_GROUP
            For intTempIndex As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                grp = m_objHistoryViewSelectedItems(intTempIndex).ItemTypeGroup
                If grp = HISTORY_VIEW_ITEMS_GROUP.WIND_SPEED Then
                    m_objHistoryRecordTmp = m_objHistoryViewSelectedItems(intTempIndex)
                    m_objHistoryRecordTmp.SetConvertor(value)
                    m_objHistoryViewSelectedItems.RemoveAt(intTempIndex)
                    m_objHistoryViewSelectedItems.Insert(intTempIndex, m_objHistoryRecordTmp)
                End If

            Next
        End Set
    End Property

    ''' <summary>
    ''' Same copy-and-replace pattern, for items whose group is NONE.
    ''' </summary>
    Public WriteOnly Property NONEConvertor() As ValueConvertor
        Set(ByVal value As ValueConvertor)
            Dim m_objHistoryRecordTmp As SensorsLogItemsDefinition_Struct
            Dim grp As HISTORY_VIEW_ITEMS_GROUP
            For intTempIndex As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                grp = m_objHistoryViewSelectedItems(intTempIndex).ItemTypeGroup
                If grp = HISTORY_VIEW_ITEMS_GROUP.NONE Then
                    m_objHistoryRecordTmp = m_objHistoryViewSelectedItems(intTempIndex)
                    m_objHistoryRecordTmp.SetConvertor(value)
                    m_objHistoryViewSelectedItems.RemoveAt(intTempIndex)
                    m_objHistoryViewSelectedItems.Insert(intTempIndex, m_objHistoryRecordTmp)
                End If

            Next
        End Set
    End Property


    ''' <summary>
    ''' Same copy-and-replace pattern, for PRESSURE items, whose divider is 1.
    ''' </summary>
    Public WriteOnly Property PRESSUREConvertor() As ValueConvertor
        Set(ByVal value As ValueConvertor)
            Dim m_objHistoryRecordTmp As SensorsLogItemsDefinition_Struct
            Dim grp As HISTORY_VIEW_ITEMS_GROUP
            For intTempIndex As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                grp = m_objHistoryViewSelectedItems(intTempIndex).ItemTypeGroup
                If grp = HISTORY_VIEW_ITEMS_GROUP.PRESSURE Then
                    m_objHistoryRecordTmp = m_objHistoryViewSelectedItems(intTempIndex)
                    m_objHistoryRecordTmp.SetConvertor(value)
                    m_objHistoryViewSelectedItems.RemoveAt(intTempIndex)
                    m_objHistoryViewSelectedItems.Insert(intTempIndex, m_objHistoryRecordTmp)
                End If

            Next
        End Set
    End Property

    ''' <summary>
    ''' Same copy-and-replace pattern, applied to items in the DAY group.
    ''' </summary>
    Public WriteOnly Property DDATEConvertor() As ValueConvertor
        Set(ByVal value As ValueConvertor)
            Dim m_objHistoryRecordTmp As SensorsLogItemsDefinition_Struct
            Dim grp As HISTORY_VIEW_ITEMS_GROUP
            For intTempIndex As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                grp = m_objHistoryViewSelectedItems(intTempIndex).ItemTypeGroup
                If grp = HISTORY_VIEW_ITEMS_GROUP.DAY Then
                    m_objHistoryRecordTmp = m_objHistoryViewSelectedItems(intTempIndex)
                    m_objHistoryRecordTmp.SetConvertor(value)
                    m_objHistoryViewSelectedItems.RemoveAt(intTempIndex)
                    m_objHistoryViewSelectedItems.Insert(intTempIndex, m_objHistoryRecordTmp)
                End If

            Next
        End Set
    End Property

    ''' <summary>
    ''' Same copy-and-replace pattern, for STATUS items.
    ''' </summary>
    Public WriteOnly Property StatusConvertor() As ValueConvertor
        Set(ByVal value As ValueConvertor)
            Dim m_objHistoryRecordTmp As SensorsLogItemsDefinition_Struct
            Dim grp As HISTORY_VIEW_ITEMS_GROUP

            For intTempIndex As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                grp = m_objHistoryViewSelectedItems(intTempIndex).ItemTypeGroup
                If grp = HISTORY_VIEW_ITEMS_GROUP.STATUS Then
                    m_objHistoryRecordTmp = m_objHistoryViewSelectedItems(intTempIndex)
                    m_objHistoryRecordTmp.SetConvertor(value)
                    m_objHistoryViewSelectedItems.RemoveAt(intTempIndex)
                    m_objHistoryViewSelectedItems.Insert(intTempIndex, m_objHistoryRecordTmp)
                End If

            Next
        End Set
    End Property


    ''' <summary>
    ''' The item definitions are one setup record, read whole like a plain table, not block by block.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        ' Passes the whole record size set in InitializeTable, so InitializeTable must run first.
        Return ReadData(conv_buf, Primary, m_intTableCommandID, CUShort(m_intTotalTableDataSize), offset, m_enumTableVersion)
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        MyBase.IsHistoryTable = False
        ' Two bytes per item, group code and selection flag; 20 items give a 40-byte record.
        struct_size = m_listStrHistoryViewItems.Count * 2 'the size of YES_NO sponsed for real value
        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange(Me.m_listStrHistoryViewItems)
        ' Column names must be in place before the DB table is created, which gives one column per
        ' item in list order.
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        ' The table holds exactly one record, so the total size equals the record size.
        m_intTotalTableDataSize = m_intRecordSize
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If data_direction = DataDirection.Receive Then
            CopyData_ForReceive()

        Else
            CopyData_ForTransmit()

        End If

    End Sub
    ''' <summary>
    ''' Parses the buffer in item-list order, reading the group byte then the selection byte for
    ''' each item, which matches CopyData_ForTransmit. All four collections are cleared first, so a
    ''' receive replaces the previous definitions entirely.
    ''' </summary>
    Private Sub CopyData_ForReceive()
        Dim yesNo As Byte
        Dim GroupType As Byte
        Dim id As Integer = 1
        Dim strFieldName As String = ""
        Dim intIndex As Int16 = 0
        Dim intTemperatureSensorIndex As Integer = 1
        Dim strTemperatureHeaderOrdered As String() = {"MIN", "AVG", "MAX"}

        m_boolReadingInProcess = False
        m_objHistoryViewSelectedItems.Clear()
        m_strHistoryViewSelectedItemsNames.Clear()
        m_strHistoryViewSelectedItemsLanguageNames.Clear()
        m_objHistoryViewItemsDefinition.Clear()
        Try
            For intIndex = 0 To m_listStrHistoryViewItems.Count - 1
                m_objHistoryRecord = New SensorsLogItemsDefinition_Struct
                ElementConverterA(conv_buf, GroupType, DataDirection.Receive, id)
                ElementConverterA(conv_buf, yesNo, DataDirection.Receive, id)
                strFieldName = m_listStrHistoryViewItems(intIndex)
                ' Temperature items are renamed by their last suffix. Example: "TEMP_1_MIN" gives
                ' the token "HistoryViewItem_TEMP_SENSOR_MIN". The sensor index only advances
                ' after a MAX item, so each sensor's items must arrive with MAX last, or the next
                ' sensor's names will not match.
                If m_listStrHistoryViewItems(intIndex).Contains($"TEMP_{intTemperatureSensorIndex}_") Then
                    strFieldName = $"TEMP_SENSOR_{m_listStrHistoryViewItems(intIndex).Substring(m_listStrHistoryViewItems(intIndex).LastIndexOf("_") + 1)}"
                    m_objHistoryRecord.ItemLanguageName = $"HistoryViewItem_{strFieldName}".ToString.Replace("{0}", CStr(intTemperatureSensorIndex))
                    If strFieldName.Contains("MAX") Then
                        intTemperatureSensorIndex += 1
                    End If

                Else
                    m_objHistoryRecord.ItemLanguageName = $"HistoryViewItem_{strFieldName}"

                End If
                m_objHistoryRecord.ItemName = m_listStrHistoryViewItems(intIndex)
                m_objHistoryRecord.ItemSelected = yesNo
                m_objHistoryRecord.ItemTypeGroup = GroupType
                ' SetDivider reads ItemTypeGroup, so it has to follow the group assignment just
                ' above.
                m_objHistoryRecord.SetDivider()
                If m_objHistoryRecord.ItemSelected = YES_NO.YES Then
                    m_strHistoryViewSelectedItemsNames.Add(CStr(m_objHistoryRecord.ItemName))
                    m_strHistoryViewSelectedItemsLanguageNames.Add(CStr(m_objHistoryRecord.ItemLanguageName))
                    m_objHistoryViewSelectedItems.Add(m_objHistoryRecord)
                End If
                ' Add throws on a repeated item name; the Catch then rethrows with only the
                ' message text kept.
                m_objHistoryViewItemsDefinition.Add(m_listStrHistoryViewItems(intIndex), m_objHistoryRecord)
            Next

            ' Writes the single DB row from the definitions just built. The buffer cursor is
            ' stored below only when parsing succeeded, since the Catch rethrows.
            AddReceivedRecordToDB()
            DisposeObject(m_objHistoryRecord)

        Catch ex As Exception
            DisposeObject(m_objHistoryRecord)
            Throw New Exception("Error On CopyData_ForReceive: " & ex.Message)
        End Try
        m_intHistoryIndex = id

    End Sub

    ''' <summary>
    ''' Writes group and selection per item in the same order CopyData_ForReceive reads them. Each
    ''' name is looked up in the definition list, so a missing entry raises an error here.
    ''' </summary>
    Private Sub CopyData_ForTransmit()
        Dim yes_no As Byte
        Dim GroupType As Byte
        Dim id As Integer = 1
        Dim intIndex As Int16
        Try
            m_boolReadingInProcess = False
            For intIndex = 0 To m_listStrHistoryViewItems.Count - 1
                yes_no = CByte(m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems(intIndex)).ItemSelected)
                GroupType = CByte(m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems(intIndex)).ItemTypeGroup)
                ElementConverterA(conv_buf, GroupType, DataDirection.Transmit, id)
                ElementConverterA(conv_buf, yes_no, DataDirection.Transmit, id)
            Next

        Catch ex As Exception
            Throw New Exception("Error On CopyData_ForTransmit: " & ex.Message)
        End Try
        m_intHistoryIndex = id


    End Sub

    ''' <summary>
    ''' The selected language is not used; the template row is expanded into one metadata row per
    ''' item column.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Return AddHistoryDevicesRowsToMDT(m_intTableTotalRows, "Template")
    End Function
    ''' <summary>
    ''' Uses the first metadata row whose FieldName contains historyDeviceName as a template and
    ''' inserts a clone after it for each DB column from index 2 up to numberOfDevices - 1. The
    ''' template row is removed only after every clone succeeds.
    ''' </summary>
    Protected Overrides Function AddHistoryDevicesRowsToMDT(ByVal numberOfDevices As Integer, ByVal historyDeviceName As String, Optional ByVal headerIndexes As List(Of Integer) = Nothing) As Boolean
        Dim specFilter As String = String.Format("{0} like '%{1}%'", "FieldName", historyDeviceName)
        Dim s1 = Me.MetadataTable.Select(specFilter).FirstOrDefault
        Dim FromCol As Integer = CInt(s1.Item("FromCol"))
        Dim startRowIndex As Integer = Me.MetadataTable.Rows.IndexOf(s1)
        Dim ToCol As Integer = CInt(s1.Item("ToCol"))
        Dim fieldName = s1.Item("FieldName").ToString.Split("_"c)(0)
        Dim x As Integer = 0
        Dim visibleIndex As Integer = 3
        Dim dataRowToAdd As DataRow
        For id As Integer = 2 To numberOfDevices - 1
            Try
                Dim name As String = Me.m_dtObjTableDB.Columns(id).ColumnName
                Dim langToken = $"HistoryViewItem_{Me.m_dtObjTableDB.Columns(id).ColumnName}"
                Dim header = langToken
                Dim index As Int16 = increase(FromCol)
                ' Lays clones out on a grid ToCol + 1 cells wide. Example: with ToCol 3 the width
                ' is 4, so index 6 lands at column 6 Mod 4 = 2, row Floor(6 / 4) = 1.
                Dim fromRow As Integer = CInt(Math.Floor(index / (ToCol + 1)))
                dataRowToAdd = Me.MetadataTable.NewRow()
                dataRowToAdd.ItemArray = CType(s1.ItemArray.Clone, Object())
                If headerIndexes Is Nothing Then
                    dataRowToAdd.Item("FieldName") = $"{fieldName}_{langToken}"
                    dataRowToAdd.Item("CaptionText") = StringToCapitalFirstLetters(header)

                Else
                    dataRowToAdd.Item("FieldName") = $"{fieldName}_{langToken}"
                    ' When header indexes are given, the caption is taken from them by DB column
                    ' index rather than from the language token.
                    dataRowToAdd.Item("CaptionText") = headerIndexes(id)

                End If

                dataRowToAdd.Item("FromCol") = index Mod (ToCol + 1)
                dataRowToAdd.Item("ToCol") = index Mod (ToCol + 1)
                dataRowToAdd.Item("FromRow") = fromRow
                dataRowToAdd.Item("ToRow") = fromRow
                dataRowToAdd.Item("IsReadOnly") = "FALSE"
                dataRowToAdd.Item("VisibleIndex") = visibleIndex
                Me.MetadataTable.Rows.InsertAt(dataRowToAdd, startRowIndex + 1 + increase(x))
                visibleIndex += 1
            Catch ex As Exception
                WriteErrorToFile("cIrrigationProTable", "AddDevicesRowsToMDT", CType(m_intControllerID, Byte), m_intTableCommandID, ex.ToString)
                ' A failure logs and returns False, leaving any clones already inserted and the
                ' template row still in the table.
                Return False

            End Try
        Next
        'Remove original 
        Me.MetadataTable.Rows.Remove(s1)
        Return True


    End Function

    ''' <summary>
    ''' One grid row per item, with two columns: the display token and the selection flag.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_listStrHistoryViewItems.Count
        m_intTableTotalColumns = 2
    End Sub

    ''' <summary>
    ''' Column 0 gets the language token and column 1 gets 1 or 0, read from the enum name stored in
    ''' DB row 0. Any failure, for example no row 0, ends the fill quietly and leaves the grid
    ''' partly filled.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim rowIndex As Int16

        Try

            For rowIndex = 0 To m_listStrHistoryViewItems.Count - 1
                m_objHistoryRecord = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems(rowIndex))
                dg_table(rowIndex, 0) = m_objHistoryRecord.ItemLanguageName
                dg_table(rowIndex, 1) = IIf(CType([Enum].Parse(GetType(YES_NO), CStr(m_dtObjTableDB.Rows(0).Item(rowIndex))), YES_NO) = YES_NO.YES, 1, 0)
            Next
        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Each structure is copied out, removed and re-added because SortedList items are structures.
    ''' Only the definition list changes; the selected lists and the DB row stay as they were until
    ''' the next receive. Errors are swallowed.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim rowIndex As Int16
        Dim itemToChange As SensorsLogItemsDefinition_Struct
        Try
            For rowIndex = 0 To m_listStrHistoryViewItems.Count - 1
                itemToChange = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems(rowIndex))
                m_objHistoryViewItemsDefinition.Remove(m_listStrHistoryViewItems(rowIndex))
                itemToChange.ItemSelected = CType(dg_table(rowIndex, 1), YES_NO)
                m_objHistoryViewItemsDefinition.Add(m_listStrHistoryViewItems(rowIndex), itemToChange)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Replaces the table contents with one row holding each item's selection as its enum name, the
    ''' form Enum.Parse reads back in ConvertDataFromStructureToDataTable and
    ''' ConvertDBToDataStructure.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

        Dim strColumnNameIndex As Int16
        Dim strColumnName As String
        Dim tempDefIndex As SensorsLogItemsDefinition_Struct

        m_dtObjTableDB.Clear()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        For strColumnNameIndex = 0 To m_strListDBTableColumnsNames.Count - 1
            m_objTableRecordToAdd.Item(m_strListDBTableColumnsNames(strColumnNameIndex)) = m_objHistoryViewItemsDefinition(m_strListDBTableColumnsNames(strColumnNameIndex)).ItemSelected.ToString
        Next
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objTableRecordToAdd)
    End Sub
    ''' <summary>
    ''' Rebuilds the definition list from the DB columns, pairing column i with
    ''' m_strListDBTableColumnsNames(i), so both must be in the same order. The selected-item lists
    ''' are not rebuilt here.
    ''' </summary>
    Private Sub ConvertDBToDataStructure()
        Dim strColumnNameIndex As Int32
        ' Copying first lets existing definitions survive the Clear below and be reused by name.
        Dim previousDefinitions As New SortedList(Of String, SensorsLogItemsDefinition_Struct)(m_objHistoryViewItemsDefinition)
        m_objHistoryViewItemsDefinition.Clear()
        For strColumnNameIndex = 0 To m_dtObjTableDB.Columns.Count - 1
            m_objHistoryRecord = New SensorsLogItemsDefinition_Struct
            If previousDefinitions.ContainsKey(m_strListDBTableColumnsNames(strColumnNameIndex)) Then
                m_objHistoryRecord = previousDefinitions(m_strListDBTableColumnsNames(strColumnNameIndex))
            End If
            m_objHistoryRecord.ItemName = m_dtObjTableDB.Columns(strColumnNameIndex).ColumnName
            ' Needs row 0. Entries already defined keep their group, divider and language name;
            ' new entries carry only the name and the selection.
            m_objHistoryRecord.ItemSelected = Val([Enum].Parse(GetType(YES_NO), CStr(m_dtObjTableDB.Rows(0).Item(strColumnNameIndex))))
            m_objHistoryViewItemsDefinition.Add(m_strListDBTableColumnsNames(strColumnNameIndex), m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next

    End Sub

End Class
#End Region
#End Region
