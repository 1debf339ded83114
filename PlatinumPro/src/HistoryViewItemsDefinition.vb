' Keeps the list of items a history view can show, each with a selected flag and a type group, and
' moves it between a buffer of two bytes per item, a one-row DataTable and a two-column grid. A
' receive rebuilds the keyed list of every item and three parallel lists of the selected ones,
' then writes the flags into the table row. A transmit writes the keyed list back out in the same
' item order. Grid edits reach the keyed list through UpdateStruct, and assigning TableDB rebuilds
' it from the table. The convertor setters touch only the selected list, so they act on what the
' latest receive left there.
Imports DalnoMex


Public Class HistoryViewItemsDefinition
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Every item, keyed by its item name; CopyData_ForTransmit, AddReceivedRecordToDB and the grid
    ''' methods all look entries up here, so a name missing from it makes them throw.
    ''' </summary>
    Dim m_objHistoryViewItemsDefinition As New SortedList(Of String, HistoryViewItemsDefinition_Struct)
    ''' <summary>
    ''' Only items whose flag is YES_NO.Yes, in item order; kept index-aligned with the two name
    ''' lists below, and all three are refilled together only in CopyData_ForReceive.
    ''' </summary>
    Dim m_objHistoryViewSelectedItems As New List(Of HistoryViewItemsDefinition_Struct)
    Dim m_strHistoryViewSelectedItemsNames As New List(Of String)
    Dim m_strHistoryViewSelectedItemsLanguageNames As New List(Of String)

    Public Sub New()
        MyBase.New()


        _ShowColumnsHeader = True
        select_last_row = True
        m_intTableCommandID = 45
    End Sub

    ''' <summary>
    ''' The index counts only selected items, so index 0 is the first selected item, not the first
    ''' item overall; assigning through this property changes nothing.
    ''' </summary>
    Default Public Property Item(index As Integer) As HistoryViewItemsDefinition_Struct
        Get
            Return m_objHistoryViewSelectedItems(index)
        End Get
        Set(value As HistoryViewItemsDefinition_Struct)

        End Set
    End Property

    Public Overrides Property TableDB As DataTable

        Set(value As DataTable)
            ' A Nothing table is ignored, leaving both the base table and the keyed list as they
            ' were.
            If value IsNot Nothing Then
                MyBase.TableDB = value
                ConvertDBToDataStructure()
            End If
        End Set
        Get
            Return MyBase.TableDB
        End Get
    End Property

    Public ReadOnly Property SelectedItemsDefinitionList As List(Of HistoryViewItemsDefinition_Struct)
        Get
            Return m_objHistoryViewSelectedItems
        End Get

    End Property

    ''' <summary>
    ''' Returns the field lists themselves, so a caller sees later receives clear and refill them;
    ''' forDisplay picks the language-name list, otherwise the raw item names.
    ''' </summary>
    Public ReadOnly Property SelectedItemsNamseList(Optional forDisplay As Boolean = False) As List(Of String)
        Get
            If forDisplay Then
                Return m_strHistoryViewSelectedItemsLanguageNames
            Else
                Return m_strHistoryViewSelectedItemsNames
            End If
        End Get

    End Property


    Public WriteOnly Property TempConvertor As modConsts.ValueConvertor
        Set(value As modConsts.ValueConvertor)
            Dim index As Integer
            Dim itemStruct As HistoryViewItemsDefinition_Struct

            ' Each matching entry is read, changed and written back at the same index; Count stays
            ' the same, so the loop bounds and the order of the other entries hold. The keyed list
            ' of all items is not updated.
            For index = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(index).ItemTypeGroup
                    Case modConsts.HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE
                        itemStruct = m_objHistoryViewSelectedItems(index)
                        itemStruct.SetConvertor(value)
                        m_objHistoryViewSelectedItems.RemoveAt(index)
                        m_objHistoryViewSelectedItems.Insert(index, itemStruct)

                End Select
            Next

        End Set
    End Property

    Public WriteOnly Property FeedConvertor As modConsts.ValueConvertor
        Set(value As modConsts.ValueConvertor)
            Dim index As Integer
            Dim itemStruct As HistoryViewItemsDefinition_Struct

            ' Same copy, change and write-back as TempConvertor, for entries in the FEED group.
            For index = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(index).ItemTypeGroup
                    Case modConsts.HISTORY_VIEW_ITEMS_GROUP.FEED
                        itemStruct = m_objHistoryViewSelectedItems(index)
                        itemStruct.SetConvertor(value)
                        m_objHistoryViewSelectedItems.RemoveAt(index)
                        m_objHistoryViewSelectedItems.Insert(index, itemStruct)
                End Select
            Next
        End Set
    End Property

    Public WriteOnly Property TimeConvertor As modConsts.ValueConvertor
        Set(value As modConsts.ValueConvertor)
            Dim index As Integer
            Dim itemStruct As HistoryViewItemsDefinition_Struct

            ' Same copy, change and write-back as TempConvertor, for entries in the TIME group.
            For index = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(index).ItemTypeGroup
                    Case modConsts.HISTORY_VIEW_ITEMS_GROUP.TIME
                        itemStruct = m_objHistoryViewSelectedItems(index)
                        itemStruct.SetConvertor(value)
                        m_objHistoryViewSelectedItems.RemoveAt(index)
                        m_objHistoryViewSelectedItems.Insert(index, itemStruct)
                End Select
            Next
        End Set
    End Property

    Public WriteOnly Property WODConvertor As modConsts.ValueConvertor
        Set(value As modConsts.ValueConvertor)
            Dim index As Integer
            Dim itemStruct As HistoryViewItemsDefinition_Struct

            ' Same copy, change and write-back as TempConvertor, for entries in the WOD group.
            For index = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(index).ItemTypeGroup
                    Case modConsts.HISTORY_VIEW_ITEMS_GROUP.WOD
                        itemStruct = m_objHistoryViewSelectedItems(index)
                        itemStruct.SetConvertor(value)
                        m_objHistoryViewSelectedItems.RemoveAt(index)
                        m_objHistoryViewSelectedItems.Insert(index, itemStruct)
                End Select
            Next

        End Set
    End Property


    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        MyBase.IsHistoryTable = False

        ' Two bytes per item, matching the two Byte values (selected flag, then type group) read
        ' and written per item in CopyData.
        struct_size = m_listStrHistoryViewItems.Count * 2

        m_strListDBTableColumnsNames.Clear()
        ' The table columns become exactly the item names in item order, which is the order
        ' AddReceivedRecordToDB and ConvertDBToDataStructure rely on.
        m_strListDBTableColumnsNames.AddRange(m_listStrHistoryViewItems)
        CreateHistoryDBTable()

        m_intRecordSize = struct_size
        ' The whole table is a single record.
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Select Case data_direction
            Case DataDirection.ReceiveData
                CopyData_ForReceive()
            ' Any direction other than ReceiveData is treated as transmit.
            Case Else
                CopyData_ForTransmit()
        End Select
    End Sub

    Private Sub CopyData_ForReceive()
        Dim Selected As Byte
        Dim ItemType As Byte
        ' The buffer position starts at 1 and is stored in m_intHistoryIndex once the loop ends.
        Dim conv_offset As Integer = 1

        Dim temp_string As String = ""
        Dim index As Short = 0
        Dim temp_sensors As Integer = 1
        Dim minAvgMax_strings() As String = {"MIN", "AVG", "MAX"}

        m_boolReadingInProcess = False
        ' All four collections are cleared first so a repeated receive does not append to or
        ' collide with the previous one.
        m_objHistoryViewSelectedItems.Clear()
        m_strHistoryViewSelectedItemsNames.Clear()
        m_strHistoryViewSelectedItemsLanguageNames.Clear()
        m_objHistoryViewItemsDefinition.Clear()

        Try
            For index = 0 To m_listStrHistoryViewItems.Count - 1
                m_objHistoryRecord = New HistoryViewItemsDefinition_Struct

                ElementConverterA(conv_buf, Selected, DataDirection.ReceiveData, conv_offset)
                ElementConverterA(conv_buf, ItemType, DataDirection.ReceiveData, conv_offset)

                temp_string = m_listStrHistoryViewItems(index)
                ' Temperature items are matched against a running sensor counter. For example,
                ' "TEMP_1_MIN" contains "TEMP_1_", so temp_string becomes "TEMP_SENSOR_MIN". After
                ' "TEMP_1_MAX" the counter moves to 2. Sensors therefore have to arrive in order,
                ' each ending with its MAX item; a name that skips ahead goes to the Else branch
                ' unchanged.
                If m_listStrHistoryViewItems(index).Contains(String.Format("TEMP_{0}_", temp_sensors)) Then
                    temp_string = "TEMP_SENSOR_" & m_listStrHistoryViewItems(index).Substring(m_listStrHistoryViewItems(index).LastIndexOf("_") + 1)

                    m_objHistoryRecord.ItemLanguageName = String.Format("HistoryViewItem_{0}", temp_string).ToString.Replace("{0}", temp_sensors)
                    ' temp_string ends with the text after the last underscore, so this tests that
                    ' suffix.
                    If temp_string.Contains("MAX") Then
                        temp_sensors += 1
                    End If


                Else
                    m_objHistoryRecord.ItemLanguageName = String.Format("HistoryViewItem_{0}", temp_string)


                End If
                m_objHistoryRecord.ItemName = m_listStrHistoryViewItems(index)
                m_objHistoryRecord.ItemSelected = Selected
                m_objHistoryRecord.ItemTypeGroup = ItemType
                m_objHistoryRecord.SetDivider()
                ' Only selected items enter the three parallel lists; unselected ones still go
                ' into the keyed list below.
                If m_objHistoryRecord.ItemSelected = YES_NO.Yes Then
                    m_strHistoryViewSelectedItemsNames.Add(m_objHistoryRecord.ItemName)
                    m_strHistoryViewSelectedItemsLanguageNames.Add(m_objHistoryRecord.ItemLanguageName)
                    m_objHistoryViewSelectedItems.Add(m_objHistoryRecord)
                End If
                ' SortedList.Add throws on a duplicate item name; the Catch rethrows it with only
                ' the message kept.
                m_objHistoryViewItemsDefinition.Add(m_listStrHistoryViewItems.Item(index), m_objHistoryRecord)

            Next
            ' Runs once after all items are read, because it looks up every column name in the
            ' keyed list.
            AddReceivedRecordToDB()
            DisposeObject(m_objHistoryRecord)
        Catch ex As Exception
            DisposeObject(m_objHistoryRecord)
            Throw New Exception("Error On CopyData_ForReceive: " & ex.Message)
        End Try

        m_intHistoryIndex = conv_offset
    End Sub

    Private Sub CopyData_ForTransmit()
        Dim index As Short
        Dim item_selected As Byte
        Dim itemTypeGroup As Byte

        Dim conv_offset As Integer = 1

        Try
            m_boolReadingInProcess = False
            ' Writes the same per-item layout as the receive, selected flag then type group, in
            ' item order. An item absent from the keyed list (for example, before any receive)
            ' throws here and is rethrown with a prefix.
            For index = 0 To m_listStrHistoryViewItems.Count - 1

                item_selected = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems.Item(index)).ItemSelected
                itemTypeGroup = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems.Item(index)).ItemTypeGroup

                ElementConverterA(conv_buf, item_selected, DataDirection.TransmitData, conv_offset)
                ElementConverterA(conv_buf, itemTypeGroup, DataDirection.TransmitData, conv_offset)

            Next
        Catch ex As Exception
            Throw New Exception("Error On CopyData_ForTransmit: " & ex.Message)
        End Try

        m_intHistoryIndex = conv_offset
    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        ' The row count set in SetRowsAndColsNum, which is the item count, is used as the number
        ' of devices.
        Return AddHistoryDevicesRowsToMDT(m_intTableTotalRows, "Template")

    End Function

    Protected Overrides Function AddHistoryDevicesRowsToMDT(numberOfDevices As Integer, historyDeviceName As String, Optional headerIndexes As List(Of Integer) = Nothing) As Boolean

        ' A template row whose FieldName contains historyDeviceName must exist. This lookup is
        ' outside the Try, so a missing template fails straight to the caller instead of returning
        ' False.
        Dim Template1 As DataRow = MetadataTable.Select($"FieldName like '%{historyDeviceName}%'").FirstOrDefault
        Dim FromCol As Integer = Template1("FromCol") 'x index for each new row
        Dim FromRow1 As Integer = MetadataTable.Rows.IndexOf(Template1) 'save the y of the 1st row
        Dim ToCol As Integer = Template1("ToCol")
        ' The text before the first underscore becomes the prefix of every generated FieldName.
        Dim fieldName As String = Template1("FieldName").ToString.Split("_")(0)
        Dim visible_index As Integer = 0
        Dim visible_index1 As Integer = 3
        Dim NewRow As DataRow


        ' Starts at column 2, so table columns 0 and 1 get no metadata row.
        For j As Integer = 2 To numberOfDevices - 1

            Try
                Dim tempFieldName As String


                tempFieldName = m_dtObjTableDB.Columns(j).ColumnName


                Dim deviceIndex As String
                Dim FieldNameWithLanguage As String
                Dim CaptionText As String

                If tempFieldName.StartsWith("TEMP_") Then
                    ' The second underscore-separated part is the sensor number, e.g. "TEMP_2_AVG"
                    ' gives "2"; the "||" in the caption separates that number from the text key.
                    deviceIndex = tempFieldName.Split("_")(1)
                    If tempFieldName.EndsWith("_MIN") Then
                        FieldNameWithLanguage = $"HistoryViewItem_TEMP_MIN_{deviceIndex}"
                        CaptionText = $"HistoryViewItem_TEMP_MIN||{deviceIndex}"
                    End If
                    If tempFieldName.EndsWith("_AVG") Then
                        FieldNameWithLanguage = $"HistoryViewItem_TEMP_AVG_{deviceIndex}"
                        CaptionText = $"HistoryViewItem_TEMP_AVG||{deviceIndex}"
                    End If
                    If tempFieldName.EndsWith("_MAX") Then
                        FieldNameWithLanguage = $"HistoryViewItem_TEMP_MAX_{deviceIndex}"
                        CaptionText = $"HistoryViewItem_TEMP_MAX||{deviceIndex}"
                    End If
                Else
                    FieldNameWithLanguage = $"HistoryViewItem_{m_dtObjTableDB.Columns(j).ColumnName}"
                    CaptionText = FieldNameWithLanguage
                End If


                Dim col As Short = increase(FromCol)
                ' Positions wrap across a grid ToCol+1 wide: with ToCol = 3 and col = 5, the row
                ' is Floor(5/4) = 1 and the column is 5 Mod 4 = 1.
                Dim ToRow As Integer = Math.Floor(col / (ToCol + 1))
                NewRow = MetadataTable.NewRow
                NewRow.ItemArray = Template1.ItemArray.Clone
                'the new row will be identical to the first row (the ItemArray property is an array that represents the entire row)

                If headerIndexes Is Nothing Then
                    NewRow("FieldName") = String.Format("{0}{1}{2}", fieldName, "_", FieldNameWithLanguage) 'write the current Device row's FieldName
                    NewRow("CaptionText") = StringToCapitalFirstLetters(CaptionText)
                Else

                    NewRow("FieldName") = String.Format("{0}{1}{2}", fieldName, "_", FieldNameWithLanguage) 'write the current Device row's FieldName
                    ' With header indexes given, the caption is the entry at the same column index
                    ' j instead of the capitalised caption key.
                    NewRow("CaptionText") = headerIndexes.Item(j)
                End If


                NewRow("FromCol") = col Mod (ToCol + 1)
                NewRow("ToCol") = col Mod (ToCol + 1)
                NewRow("FromRow") = ToRow
                NewRow("ToRow") = ToRow
                NewRow("IsReadOnly") = "FALSE"
                ' Visible indexes run 3, 4, 5 and so on, one per generated row.
                NewRow("VisibleIndex") = visible_index1
                ' Rows are inserted just after the template, so the template row's own index stays
                ' valid for every insert and for the removal after the loop.
                MetadataTable.Rows.InsertAt(NewRow, FromRow1 + 1 + increase(visible_index))
                visible_index1 += 1

            Catch ex As Exception
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
                ' Returns on the first failure, leaving the rows added so far and the template
                ' still in the table.
                Return False
            End Try


        Next
        ' The template exists only to be cloned, so it is dropped once every row has been
        ' generated.
        MetadataTable.Rows.Remove(Template1)

        Return True


    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_listStrHistoryViewItems.Count
        ' Two columns: the item's language name and its selected flag.
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim row_index As Short

        For row_index = 0 To m_listStrHistoryViewItems.Count - 1

            m_objHistoryRecord = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems.Item(row_index))

            dg_table(row_index, 0) = m_objHistoryRecord.ItemLanguageName
            ' Transposes the data: the table holds one row with a column per item, and the grid
            ' holds a row per item. Enum.Parse accepts the numeric text AddReceivedRecordToDB
            ' stores, and any value other than Yes shows as 0.
            dg_table(row_index, 1) = IIf([Enum].Parse(GetType(YES_NO), m_dtObjTableDB.Rows(0)(row_index)) = YES_NO.Yes, 1, 0)

        Next

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim index As Short
        Dim deviceStructure As HistoryViewItemsDefinition_Struct
        Try


            For index = 0 To m_listStrHistoryViewItems.Count - 1

                ' The entry is copied, changed, then removed and re-added under the same key.
                ' CopyData_ForTransmit reads this keyed list, so grid edits reach the next
                ' transmit, but the selected-item lists stay as they were.
                deviceStructure = m_objHistoryViewItemsDefinition.Item(m_listStrHistoryViewItems.Item(index))
                deviceStructure.ItemSelected = dg_table(index, 1)
                m_objHistoryViewItemsDefinition.Remove(m_listStrHistoryViewItems.Item(index))
                m_objHistoryViewItemsDefinition.Add(m_listStrHistoryViewItems.Item(index), deviceStructure)


            Next
        Catch ex As Exception
            ' Any failure, such as a missing key or a bad grid value, leaves the entries already
            ' updated in place and only signals the caller to abort.
            AbortTransmit = True
        End Try


    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        Dim index As Short
        ' The table is emptied so it always holds exactly one row.
        m_dtObjTableDB.Clear()

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        For index = 0 To m_strListDBTableColumnsNames.Count - 1
            ' Each column stores the item's flag as text, which
            ' ConvertDataFromStructureToDataTable and ConvertDBToDataStructure later parse back
            ' with Enum.Parse.
            m_objTableRecordToAdd.Item(m_strListDBTableColumnsNames(index)) = m_objHistoryViewItemsDefinition.Item(m_strListDBTableColumnsNames.Item(index)).ItemSelected.ToString
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objTableRecordToAdd)

    End Sub

    Private Sub ConvertDBToDataStructure()
        ' The copy is taken before the Clear so that earlier group and language names can be
        ' looked up while the list is rebuilt.
        Dim previousItems As New SortedList(Of String, HistoryViewItemsDefinition_Struct)(m_objHistoryViewItemsDefinition)
        Dim previousItem As HistoryViewItemsDefinition_Struct

        m_objHistoryViewItemsDefinition.Clear()


        For index = 0 To m_dtObjTableDB.Columns.Count - 1

            m_objHistoryRecord = New HistoryViewItemsDefinition_Struct
            m_objHistoryRecord.ItemName = m_dtObjTableDB.Columns(index).ColumnName
            ' Reads row 0, so the table must already hold its single record.
            m_objHistoryRecord.ItemSelected = Val([Enum].Parse(GetType(YES_NO), m_dtObjTableDB.Rows(0)(index)))
            If previousItems.TryGetValue(m_strListDBTableColumnsNames(index), previousItem) Then
                m_objHistoryRecord.ItemTypeGroup = previousItem.ItemTypeGroup
                m_objHistoryRecord.ItemLanguageName = previousItem.ItemLanguageName
                ' Entries with no earlier match keep the default group and language name, and
                ' SetDivider is not called for them.
                m_objHistoryRecord.SetDivider()
            End If

            ' The key comes from m_strListDBTableColumnsNames but ItemName comes from the table,
            ' so both must list the columns in the same order. Group and language name are kept
            ' from an earlier entry of the same key, and the selected-item lists are not rebuilt.
            m_objHistoryViewItemsDefinition.Add(m_strListDBTableColumnsNames(index), m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)

        Next
    End Sub
End Class
