' Turns history records read from the controller into rows of a DataTable, and builds the metadata
' that lays out its columns. CopyData parses each block into records, skipping repeated indexes
' and aborting on out-of-order or old ones, and queues the records. AddReceivedRecordToDB then
' takes them from the queue one at a time into the table that LoadRelatedTableData created. The
' selected-items definition made in InitializeTable fixes the column list and the record size, so
' InitializeTable must run before LoadRelatedTableData and CopyData.
Imports DalnoMex.Form1
Imports DalnoMex

Public Class HistoryView
    Inherits cPlatinumProHistoryTable

    Public Delegate Function RecordIndexPredicate(ByVal index As Integer) As Boolean

    Public Overrides ReadOnly Property RelatedTableDBTableNames As List(Of String)
        Get
            Return New List(Of String)({"History Setup"})
        End Get
    End Property

#Region "Members"
    Private m_objHistoryViewItemsDefinition As HistoryViewItemsDefinition
    ''' <summary>
    ''' Set from the table preferences in InitializeTable and handed to the items definition as its
    ''' WOD convertor on every CopyData call.
    ''' </summary>
    Private m_objPressureConvertFunction As modConsts.ValueConvertor
    ' The highest record index read so far and the records read by index, as the irrigation sensors log keeps them.
    Private Last_Indexes_Counters As ULong
    ''' <summary>
    ''' Keyed by record index, so a record the controller sends again after it was already queued is
    ''' skipped rather than added twice.
    ''' </summary>
    Private dicReceivedIndexFromController As New Dictionary(Of ULong, Object)
#End Region

#Region "Properties"
    Public Property PressureConvertFunction As modConsts.ValueConvertor
        Get
            Return m_objPressureConvertFunction
        End Get
        Set(value As modConsts.ValueConvertor)
            m_objPressureConvertFunction = value
        End Set
    End Property
#End Region
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The items definition decides which values each record holds and in what order, and every
        ' later parse and column step depends on it.
        Me.m_objHistoryViewItemsDefinition = CType(Me.CreateObjectReference("HistoryViewItemsDefinition", True, True), HistoryViewItemsDefinition)
        ' TablePreferncesSet is an Object, so this member is resolved at run time and fails there
        ' if the preferences object lacks it.
        Me.PressureConvertFunction = TablePreferncesSet.PressureToViewFunction
        ' The inherited property table is disposed before a history-specific one replaces it.
        Utilities.DisposeObject(Me.m_objPropertyTable)
        Me.m_objPropertyTable = Me.CreateObjectReference("HistoryViewHistoryPropertyTable", False, True)
    End Sub

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = 2
        select_last_row = True
        m_intTableCommandID = 151
        ' This name also becomes the DataTable's TableName in LoadRelatedTableData.
        Me.m_strTableName = "History View"
    End Sub

#Region "Structures Definitions"
    Private Structure HistoryViewRecordData
        Public RecordIndex As UInt32
        Public ListItemsData As List(Of HistoryViewItemsDefinition_Struct)

        ''' <summary>
        ''' The argument is unused and only gives a constructor that allocates the list; a default
        ''' instance has ListItemsData as Nothing.
        ''' </summary>
        Public Sub New(dummy As Integer)
            ListItemsData = New List(Of HistoryViewItemsDefinition_Struct)
        End Sub

        Public Sub SetItemsList(ListOfItems As List(Of HistoryViewItemsDefinition_Struct))
            ListItemsData = ListOfItems
        End Sub
    End Structure
#End Region

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim temp_value As UInt16

        ' Convertors are set again on every call and capture Me, so they always use this table's
        ' current unit settings.
        Me.m_objHistoryViewItemsDefinition.TempConvertor = Function(x) Me.TempToViewFormatted(x, False)
        Me.m_objHistoryViewItemsDefinition.FeedConvertor = Function(x) Me.WeightToView(x, False)
        Me.m_objHistoryViewItemsDefinition.TimeConvertor = Function(x) Utilities.FromDosTimeFormatToTime(x)
        Me.m_objHistoryViewItemsDefinition.WODConvertor = Me.m_objPressureConvertFunction
        ' Static, so the last index persists between blocks of this instance, but the continuity
        ' test skips the first record of each block.
        Static prev_Rec_index As UInt64 = 0
        Dim conv_Buf_Size = 0

        For i = 0 To Me.m_intNofRecordsInBlock - 1
            Dim tempHistoryViewItem As HistoryViewItemsDefinition_Struct

            Try
                Me.m_objHistoryRecord = New HistoryView.HistoryViewRecordData(0)
                ' Each record starts with a 4-byte index, followed by one 2-byte value per
                ' selected item, the layout that struct_size in LoadRelatedTableData describes.
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, conv_Buf_Size)

                ' A zero index, or a gap after the first record (index 8 followed by 10), stops
                ' reading the block and clears the reading flag.
                If (Me.m_objHistoryRecord.RecordIndex = 0 Or ((Me.m_objHistoryRecord.RecordIndex <> prev_Rec_index + 1) AndAlso i <> 0)) Then
                    m_boolReadingInProcess = False
                    Utilities.WriteErrorToFile("HistoryView", "CopyData", CByte(m_intControllerID), 0, "Invalid Record Index received from controller. Abort table read", 0, False, "", Nothing, CType(0, RNBL_ERRORS_CODES), Nothing)
                    Exit For
                End If

                ' Checked only on the last record of the block: if its index is not above the
                ' highest index kept so far, the whole block is old and reading stops.
                If (Me.Last_Indexes_Counters >= Me.m_objHistoryRecord.RecordIndex And i = m_intNofRecordsInBlock - 1) Then
                    m_boolReadingInProcess = False
                    Utilities.WriteErrorToFile("HistoryView", "CopyData", CByte(m_intControllerID), 0, "Record Index received is smaller then the last PC index. Abort table read", 0, False, "", Nothing, CType(0, RNBL_ERRORS_CODES), Nothing)
                    Exit For
                End If

                If (Not dicReceivedIndexFromController.ContainsKey(Me.m_objHistoryRecord.RecordIndex)) Then
                    prev_Rec_index = Me.m_objHistoryRecord.RecordIndex

                    For l = 0 To Me.m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count - 1
                        Utilities.ElementConverterA(Me.conv_buf, temp_value, data_direction, conv_Buf_Size)
                        ' Item(l) is paired with the l-th value read, so values stay in the
                        ' selected-items order that AddReceivedRecordToDB relies on.
                        tempHistoryViewItem = Me.m_objHistoryViewItemsDefinition.Item(l)
                        tempHistoryViewItem.Value = Me.UnSign_to_Unsign_Int(temp_value)
                        Me.m_objHistoryRecord.ListItemsData.Add(tempHistoryViewItem)
                    Next
                    ' Write to the log file that we got an history record
                    Utilities.WriteLoggerFile("Platinum History View", "CopyData", Me.m_intControllerID, Me.m_intTableCommandID, String.Format("Add New Record: [index: {0}] [GrowthDay:{1}] , [Time: {2}]", prev_Rec_index, Me.m_objHistoryRecord.ListItemsData(0).Value, Me.m_objHistoryRecord.ListItemsData(1).Value), 0, False, False, "", False, False, "", False)

                    Me.m_intCurrentPCIndex = Me.m_objHistoryRecord.RecordIndex
                    Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)
                    Utilities.DisposeObject(Me.m_objHistoryRecord)
                    Me.dicReceivedIndexFromController.Add(prev_Rec_index, Me.m_objHistoryRecord)
                Else
                    ' For a repeated index only the values are skipped, because the 4-byte index
                    ' was already consumed; with 5 items the offset moves 10 bytes.
                    prev_Rec_index = Me.m_objHistoryRecord.RecordIndex
                    conv_Buf_Size += Me.m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count * 2
                End If

            Catch ex As Exception
                ' Any parse failure ends the whole block by rethrowing, with the original
                ' exception text kept in the message.
                Utilities.DisposeObject(Me.m_objHistoryRecord)

                Throw New Exception(ex.ToString)
            End Try
        Next

        ' Raises the highest-kept index to the last index read in this block, never lowering it,
        ' for the old-block test on the next call.
        If Me.Last_Indexes_Counters < prev_Rec_index Then
            Me.Last_Indexes_Counters = prev_Rec_index
        End If

        ' conv_Buf_Size is the running offset passed to every ElementConverterA call and moved by
        ' the skip branch, so this stores how far into the buffer the block reached.
        Me.m_intHistoryIndex = conv_Buf_Size
    End Sub


    ''' <summary>
    ''' This method set the total numbers of rows and columns for the related table 
    ''' You can override this method and update Me.m_intTableTotalRows,Me.m_intTableTotalColumns values as needed
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        If Me.m_dtObjTableDB Is Nothing Then Exit Sub

        Me.m_intTableTotalRows = Me.m_dtObjTableDB.Rows.Count
        ' The minus one leaves out the RecordIndex column that LoadRelatedTableData places first.
        Me.m_intTableTotalColumns = Me.m_dtObjTableDB.Columns.Count - 1
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' The column count becomes the upper bound of the loop below, so that loop reaches the
        ' last column index.
        Return AddHistoryDevicesRowsToMDT(Me.m_intTableTotalColumns, "Template", Nothing)
    End Function

    Protected Overrides Function AddHistoryDevicesRowsToMDT(ByVal numberOfDevices As Integer, ByVal historyDeviceName As String, Optional ByVal headerIndexes As List(Of Integer) = Nothing) As Boolean
        ' Takes the first metadata row whose FieldName contains the given name; each generated row
        ' copies it.
        Dim templateRow As DataRow = Me.MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", historyDeviceName)).FirstOrDefault
        Dim fromCol As Integer = CInt(templateRow("FromCol"))
        Dim templateRowIndex As Integer = Me.MetadataTable.Rows.IndexOf(templateRow)
        ' The prefix before the first underscore is kept; a template named "Col_Template" gives
        ' "Col", and a column "TEMP1" then becomes "Col_TEMP1".
        Dim baseString As String = templateRow("FieldName").ToString.Split("_")(0)
        Dim insertIndex As Integer = 0
        Dim newRow As DataRow
        Dim toCol As Int16
        Dim currentColHeader As String

        ' Columns 0 to 2 get no generated row; one row is made for each column from index 3 to the
        ' last.
        For rowIndex As Integer = 3 To numberOfDevices
            Try

                currentColHeader = Me.m_dtObjTableDB.Columns(rowIndex).ColumnName
                toCol = increase(fromCol)

                newRow = Me.MetadataTable.NewRow
                newRow.ItemArray = templateRow.ItemArray.Clone

                If (headerIndexes Is Nothing) Then
                    newRow("FieldName") = baseString & "_" & currentColHeader
                    newRow("HeaderText") = baseString & "_" & currentColHeader
                    newRow("MobileHeaderText") = baseString & "_" & currentColHeader
                Else
                    newRow("FieldName") = baseString & "_" & currentColHeader
                    ' headerIndexes is indexed by column index, not by position, so it needs at
                    ' least numberOfDevices + 1 entries.
                    newRow("HeaderText") = headerIndexes.Item(rowIndex)
                    newRow("MobileHeaderText") = headerIndexes.Item(rowIndex)
                End If

                newRow("FromCol") = toCol
                newRow("ToCol") = toCol
                If currentColHeader.Contains("TEMP") OrElse currentColHeader.Contains("ATTIC") OrElse currentColHeader.Contains("OUTSIDE") Then
                    newRow("DataType") = MDT_DataTypes.REAL_DATA_TYPE_ID
                    newRow("UnitType") = MDT_UnitTypes.Temperature
                    newRow("DisplayFormat") = "N1"
                    newRow("EditFormat") = "N1"
                End If
                ' Runs after the temperature test, so a name matching both gets the weight
                ' settings.
                If currentColHeader.Contains("FEED") Then
                    newRow("DataType") = MDT_DataTypes.REAL_DATA_TYPE_ID
                    newRow("UnitType") = MDT_UnitTypes.Weight
                    newRow("DisplayFormat") = "N0"
                    newRow("EditFormat") = "N0"
                End If

                ' Inserted after the template, in loop order, so the new rows keep the column
                ' order.
                Me.MetadataTable.Rows.InsertAt(newRow, templateRowIndex + 1 + increase(insertIndex))
            Catch ex As Exception
                Utilities.WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", CByte(Me.m_intControllerID), Me.m_intTableCommandID, ex.ToString, 0, False, "", Nothing, CType(0, RNBL_ERRORS_CODES), Nothing)
                ' On failure the template and any rows already inserted stay in the metadata
                ' table, because the template is removed only after the loop completes.
                Return False
            End Try
        Next

        'removing the template row
        Me.MetadataTable.Rows.Remove(templateRow)


        Return True
    End Function

    ''' <summary>
    ''' This method is a virtual method and it is responsible for converting the data from the table data structure into datatable object
    ''' </summary>
    ''' <remarks>Each class which treat table data must over load that method</remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        If (Me.m_dtObjTableDB Is Nothing) Then Exit Sub

        'copy data from the DB
        Dim copiedDs As DataTable

        ' A copy is edited so that removing RecordIndex for display leaves the stored table, and
        ' its indexes, intact.
        copiedDs = Me.m_dtObjTableDB.Copy
        copiedDs.Columns.Remove("RecordIndex")
        dg_table.CopyOverRows(copiedDs)

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        Dim i As Integer

        Dim temp_list_names As String()

        Try
            Utilities.WriteLoggerFile("HistoryView", "AddReceivedRecordToDB", Me.m_intControllerID, 0, "m_objRecordsQueue.Count = " & Me.m_objRecordsQueue.Count.ToString, 0, False, False, "", False, False, "", False)

            ' Handles one queued record per call; an empty queue makes Dequeue throw, and the
            ' catch rethrows.
            Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue
            Utilities.WriteLoggerFile("HistoryView", "AddReceivedRecordToDB", Me.m_intControllerID, 0, "Save record number = " & Me.m_objQueueRecord.RecordIndex.ToString, 0, False, False, "", False, False, "", False)
            temp_list_names = Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).ToArray
            Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow

            ' If the first selected name is not a column, the item selection has changed and the
            ' data columns after RecordIndex are renamed in order; there must be at least as many
            ' names as data columns.
            If Not Me.m_dtObjTableDB.Columns.Contains(temp_list_names(0)) Then
                For i = 1 To Me.m_dtObjTableDB.Columns.Count - 1
                    Me.m_dtObjTableDB.Columns(i).ColumnName = temp_list_names(i - 1)
                Next
            End If


            Me.m_objTableRecordToAdd.Item("RecordIndex") = Me.m_objQueueRecord.RecordIndex

            ' Keeps a list of the indexes saved to the table.
            Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd.Item("RecordIndex")))
            For i = 0 To temp_list_names.Length - 1
                Try
                    ' A failed cell assignment is swallowed, so one bad value leaves only that
                    ' cell empty and the row is still added.
                    Me.m_objTableRecordToAdd.Item(temp_list_names(i)) = Me.m_objQueueRecord.ListItemsData(i).Value
                Catch ex As Exception

                End Try
            Next


            Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)
            Utilities.DisposeObject(Me.m_objQueueRecord)
            Utilities.DisposeObject(Me.m_objTableRecordToAdd)
        Catch ex As Exception
            Utilities.DisposeObject(Me.m_objQueueRecord)

            Utilities.DisposeObject(Me.m_objTableRecordToAdd)

            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Overrides Sub LoadRelatedTableData()

        Me.m_strListDBTableColumnsNames.Clear()
        Me.m_strListDBTableColumnsNames.Add("RecordIndex")
        Me.m_strListDBTableColumnsNames.AddRange(Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False))

        Me.CreateHistoryDBTable()
        Me.m_dtObjTableDB.TableName = Me.m_strTableName
        ' Record size in bytes: a 4-byte index plus 2 bytes per selected item; 6 items give 16.
        Me.struct_size = Me.m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count * 2 + 4
        Me.m_intRecordSize = Me.struct_size

    End Sub

    Public Overrides Function VerifyRelatedTableData(ByVal HistorySetupSavedData As Object, Optional ByVal HistorySetupLastColectData As DataTable = Nothing) As Boolean
        Dim coloumnCount As Integer = 0
        For i As Integer = 0 To HistorySetupSavedData.Columns.Count - 1

            ' Counts the "YES" cells, in any letter case, in the first row; a table with no rows
            ' makes Rows(0) throw.
            If (Not HistorySetupSavedData.Rows(0).Item(i).ToString.ToUpper = "YES") Then
                Continue For
            End If
            coloumnCount += 1
        Next i

        ' The saved setup must select exactly as many items as the current definition, or the
        ' stored data is rejected.
        If (Not coloumnCount = Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count) Then
            Return False
        End If

        ' Without last-collect data the check fails even when the saved setup matches.
        If (HistorySetupLastColectData Is Nothing) Then
            Return False
        End If

        coloumnCount = 0

        For i As Integer = 0 To HistorySetupLastColectData.Columns.Count - 1

            If (Not HistorySetupLastColectData.Rows(0).Item(i).ToString.ToUpper = "YES") Then
                Continue For
            End If
            coloumnCount += 1
        Next i

        ' Returns True only when both the saved setup and the last-collect setup match the current
        ' selected-item count.
        If (coloumnCount = Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count) Then
            Return True
        Else
            Return False
        End If

    End Function
End Class
