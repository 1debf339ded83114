' Reads blocks of sensor-log history records from a controller, turns them into rows of a data
' table and shapes the grid metadata for the table's columns. LoadRelatedTableData builds the
' table as a RecordIndex column plus one column per selected sensor item, and fixes the record
' size. CopyData parses each received block, skips repeated records, stops on out-of-order indexes
' and queues new records; AddReceivedRecordToDB then moves queued records into table rows one at a
' time. The items definition created in InitializeTable fixes the item count, column names and
' value order for all of these steps, so InitializeTable must run first.
Imports System.Windows.Forms
Imports DalnoMex

Public Class HistorySensorsLog : Inherits cIrrigationHistoryTable

    ''' <summary>
    ''' Selected sensor items in their record order; the item count and column names used by
    ''' parsing, table building, row filling and setup checks all come from here.
    ''' </summary>
    Private m_objHistoryViewItemsDefinition As HistoryViewItemsDefinition
    ''' <summary>
    ''' Set from the preferences' PressureToViewFunction in InitializeTable, and handed to the items
    ''' definition as its pressure convertor on each CopyData call.
    ''' </summary>
    Private m_objPressureConvertFunction As ValueConvertor
    ' The highest record index read so far, and the records received by index (repeats are skipped).
    Private Last_Indexes_Counters As ULong
    Private dicReceivedIndexFromController As New Dictionary(Of ULong, Object)

    Sub New()

        Me._ShowColumnsHeader = True
        Me.m_objHistoryRecord = 2
        Me.select_last_row = True
        Me.m_intTableCommandID = 94
        Me.m_strTableName = "SensorsLog"
    End Sub

    Public Overrides ReadOnly Property RelatedTableDBTableNames As System.Collections.Generic.List(Of String)
        Get
            Return New List(Of String)(New String() {"History Setup"})
        End Get
    End Property

    Public Property PressureConvertFunction As ValueConvertor
        Get
            Return Me.m_objPressureConvertFunction
        End Get
        Set(value As ValueConvertor)

            Me.m_objPressureConvertFunction = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Me.m_objHistoryViewItemsDefinition = Me.CreateObjectReference("HistoryViewItemsDefinition", True, False)

        Me.PressureConvertFunction = TablePreferncesSet.PressureToViewFunction


        ' The old property table is disposed before a new one takes its place.
        Utilities.DisposeObject(Me.m_objPropertyTable)

        Me.m_objPropertyTable = Me.CreateObjectReference("SensorsLogHistoryPropertyTable", False, True)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim temp_value As Integer

        ' The convertors are set again on every block, so a pressure function changed through
        ' PressureConvertFunction is used for the next block.
        Me.m_objHistoryViewItemsDefinition.TempConvertor = New ValueConvertor(Function(a) TempToViewFormatted(a, False))
        Me.m_objHistoryViewItemsDefinition.PRESSUREConvertor = Me.m_objPressureConvertFunction
        Me.m_objHistoryViewItemsDefinition.WIND_SPEEDConvertor = New ValueConvertor(Function(a) WindSpeedView(a))
        Me.m_objHistoryViewItemsDefinition.DDATEConvertor = New ValueConvertor(AddressOf Utilities.FromNumToDate)
        Me.m_objHistoryViewItemsDefinition.TimeConvertor = New ValueConvertor(AddressOf Utilities.FromSecondsToHHMM)
        Me.m_objHistoryViewItemsDefinition.StatusConvertor = New ValueConvertor(AddressOf FormatOnOff)
        Me.m_objHistoryViewItemsDefinition.NONEConvertor = New ValueConvertor(AddressOf Utilities.Same_Val_Delegate_Conversion)

        ' A Static local in an instance method keeps its value per instance across calls, so the
        ' index check below links each block to the one before it.
        Static last_recieved_index As ULong = 0
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim item_value As Integer = 1
        For record_index As Integer = 0 To Me.m_intNofRecordsInBlock - 1
            Try
                ' Each loop pass starts a fresh record with an empty item list.
                Me.m_objHistoryRecord = New HistoryViewRecordData(0)

                Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, item_value)

                ' A zero index always stops the read. Any other index must follow the previous
                ' one, except on the first record of a block. Example: the last index was 10 and a
                ' block arrives as 15, 17; 15 passes as the first record, but 17 is not 16, so the
                ' read stops there.
                If (Me.m_objHistoryRecord.RecordIndex = 0 Or (Me.m_objHistoryRecord.RecordIndex <> last_recieved_index + 1 AndAlso record_index <> 0)) Then

                    Me.m_boolReadingInProcess = False

                    Utilities.WriteErrorToFile("HistoryView", "CopyData", Me.m_intControllerID, 0, "Invalid Record Index received from controller. Abort table read")
                    Exit For
                End If

                ' Only the last record of a block is checked against the highest index from
                ' earlier blocks. Example: with Last_Indexes_Counters at 40, a four-record block
                ' ending in 38 stops at that record, but its first three records are already
                ' queued.
                If (Me.Last_Indexes_Counters >= Me.m_objHistoryRecord.RecordIndex And record_index = Me.m_intNofRecordsInBlock - 1) Then

                    Me.m_boolReadingInProcess = False

                    Utilities.WriteErrorToFile("HistoryView", "CopyData", Me.m_intControllerID, 0, "Record Index received is smaller then the last PC index. Abort table read")
                    Exit For
                End If

                ' The dictionary lives for the instance, so a record already taken in an earlier
                ' block is skipped rather than queued twice.
                If (Not Me.dicReceivedIndexFromController.ContainsKey(Me.m_objHistoryRecord.RecordIndex)) Then
                    last_recieved_index = Me.m_objHistoryRecord.RecordIndex

                    ' Values are read in the order of the selected items list, which is also the
                    ' column order AddReceivedRecordToDB writes them back in.
                    For I As Integer = 0 To Me.m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count - 1
                        Utilities.ElementConverterA(Me.conv_buf, temp_value, data_direction, item_value)

                        Dim data_item As SensorsLogItemsDefinition_Struct = Me.m_objHistoryViewItemsDefinition(I)
                        data_item.Value = temp_value
                        Me.m_objHistoryRecord.ListItemsData.Add(data_item)
                    Next

                    ' The log line reads items 0 and 1, so a record with fewer than two selected
                    ' items throws here and goes to the Catch.
                    Utilities.WriteLoggerFile("Irrigation History View", "CopyData", Me.m_intControllerID, Me.m_intTableCommandID, String.Format("Add New Record: [index: {0}] [GrowthDay:{1}] , [Time: {2}]", last_recieved_index, Me.m_objHistoryRecord.ListItemsData(0).Value, Me.m_objHistoryRecord.ListItemsData(1).Value))
                    ' The current PC index follows each newly accepted record. The record is
                    ' queued before it is recorded in the dictionary under its index.
                    Me.m_intCurrentPCIndex = Me.m_objHistoryRecord.RecordIndex
                    Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)
                    Utilities.DisposeObject(Me.m_objHistoryRecord)
                    Me.dicReceivedIndexFromController.Add(last_recieved_index, Me.m_objHistoryRecord)
                Else
                    last_recieved_index = Me.m_objHistoryRecord.RecordIndex
                    ' A repeat record still advances item_value past its items, four bytes each.
                    item_value += Me.m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count * 4
                End If

            Catch ex As Exception
                Utilities.DisposeObject(Me.m_objHistoryRecord)
                ' The original exception reaches the caller only as the text of a new plain
                ' Exception.
                Throw New Exception(ex.ToString)
            End Try
        Next

        ' The highest index is only ever raised. It is updated after the loop, so it also takes in
        ' records read before an abort.
        If Me.Last_Indexes_Counters < last_recieved_index Then
            Me.Last_Indexes_Counters = last_recieved_index
        End If
        ' m_intHistoryIndex keeps the buffer position reached, including after an abort.
        Me.m_intHistoryIndex = item_value
    End Sub



    Public Overrides Sub SetRowsAndColsNum()


        If m_dtObjTableDB IsNot Nothing Then

            Me.m_intTableTotalRows = Me.m_dtObjTableDB.Rows.Count
            ' The count leaves out one column, matching the RecordIndex column that
            ' ConvertDataFromStructureToDataTable drops. As a result it is also the last column
            ' index, which PrepareMDT passes on.
            Me.m_intTableTotalColumns = Me.m_dtObjTableDB.Columns.Count - 1
        End If
    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        ' Relies on SetRowsAndColsNum having set m_intTableTotalColumns.
        Return AddHistoryDevicesRowsToMDT(Me.m_intTableTotalColumns, "Template")
    End Function
    Protected Overrides Function AddHistoryDevicesRowsToMDT(numberOfDevices As Integer, historyDeviceName As String, Optional headerIndexes As List(Of Integer) = Nothing) As Boolean

        ' The first metadata row whose FieldName contains the given name serves as the template.
        ' If no row matches, SelectedRow is Nothing and the next line throws, outside the Try.
        Dim SelectedRow As DataRow = Me.MetadataTable.Select($"{"FieldName"} like '%{historyDeviceName}%'").FirstOrDefault
        Dim index As Integer = SelectedRow("FromCol")
        Dim rowIndex As Integer = Me.MetadataTable.Rows.IndexOf(SelectedRow)
        ' Only the part before the first underscore is kept. Example: "Sensor_Template" gives
        ' "Sensor", so a column "HUM_1" later becomes "Sensor_HUM_1".
        Dim NewFieldName As String = SelectedRow("FieldName").ToString.Split("_"c)(0)
        Dim headerIndexesAppendingIndex As Integer = 0
        ' Columns 0 to 2 get no metadata row; those are RecordIndex and the first two items, which
        ' CopyData logs as growth day and time. Example: with 8 columns the bound is 7, so columns
        ' 3 to 7 give five rows.
        For i As Integer = 3 To numberOfDevices
            Try
                Dim columnName As String = Me.m_dtObjTableDB.Columns(i).ColumnName
                Dim loc2 As Short = increase(index)
                Dim DuplicateDevice As DataRow = Me.MetadataTable.NewRow
                ' Cloning the item array leaves the template row unchanged while each copy is
                ' edited.
                DuplicateDevice.ItemArray = SelectedRow.ItemArray.Clone
                If headerIndexes Is Nothing Then
                    DuplicateDevice.Item("FieldName") = $"{NewFieldName}{"_"}{columnName}"
                    DuplicateDevice("HeaderText") = $"{NewFieldName}{"_"}{columnName}"
                    DuplicateDevice("MobileHeaderText") = $"{NewFieldName}{"_"}{columnName}"
                Else
                    DuplicateDevice.Item("FieldName") = $"{NewFieldName}{"_"}{columnName}"
                    ' headerIndexes is indexed by column index, so it needs an entry for every
                    ' column up to numberOfDevices.
                    DuplicateDevice("HeaderText") = headerIndexes.Item(i)
                    DuplicateDevice("MobileHeaderText") = headerIndexes.Item(i)
                End If

                DuplicateDevice("FromCol") = loc2
                DuplicateDevice("ToCol") = loc2
                ' The checks run in order, so a name containing both TEMP and HUM is treated as a
                ' temperature. Names matching none of the groups keep the template's type and
                ' formats.
                If columnName.Contains("TEMP") OrElse columnName.Contains("ATTIC") OrElse columnName.Contains("OUTSIDE") Then
                    DuplicateDevice("DataType") = MDT_DataTypes.NUMBER
                    DuplicateDevice("UnitType") = MDT_UnitTypes.Temperature
                    DuplicateDevice("DisplayFormat") = "N1"
                    DuplicateDevice("EditFormat") = "N1"
                ElseIf (columnName.Contains("HUM") Or columnName.Contains("EC") Or columnName.Contains("PH") Or
                    columnName.Contains("SPEED") Or columnName.Contains("DAILY_RAIN") Or columnName.Contains("RAIN_FLOW")) Then
                    DuplicateDevice("DataType") = MDT_DataTypes.NUMBER
                    DuplicateDevice("UnitType") = MDT_UnitTypes.None
                    DuplicateDevice("DisplayFormat") = "N1"
                    DuplicateDevice("EditFormat") = "N1"
                ElseIf columnName.Contains("VPD") Then
                    DuplicateDevice("DataType") = MDT_DataTypes.NUMBER
                    DuplicateDevice("UnitType") = MDT_UnitTypes.None
                    DuplicateDevice("DisplayFormat") = "N3"
                    DuplicateDevice("EditFormat") = "N3"
                End If
                Me.MetadataTable.Rows.InsertAt(DuplicateDevice, rowIndex + 1 + increase(headerIndexesAppendingIndex))
            Catch ex As Exception
                ' On failure the rows already inserted stay, the template is not removed and False
                ' is returned.
                WriteErrorToFile("cIrrigationProTable", "AddDevicesRowsToMDT", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
                Return False
            End Try
        Next
        ' The template row is removed only after every column has its own row.
        Me.MetadataTable.Rows.Remove(SelectedRow)
        Return True
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        If Me.m_dtObjTableDB IsNot Nothing Then

            ' The copy lets RecordIndex be dropped for display while the stored table keeps it.
            Dim temp_table As System.Data.DataTable = Me.m_dtObjTableDB.Copy()
            temp_table.Columns.Remove("RecordIndex")

            dg_table.CopyOverRows(temp_table)
        End If

    End Sub


    Protected Overrides Sub AddReceivedRecordToDB()

        Try
            Utilities.WriteLoggerFile("HistoryView", "AddReceivedRecordToDB", Me.m_intControllerID, 0, "m_objRecordsQueue.Count = " & Me.m_objRecordsQueue.Count.ToString)

            ' Each call saves one queued record, the oldest first.
            Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue

            Utilities.WriteLoggerFile("HistoryView", "AddReceivedRecordToDB", Me.m_intControllerID, 0, "Save record number = " & Me.m_objQueueRecord.RecordIndex.ToString)

            Dim m_strListDBTableColumnsNames() As String = Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).ToArray

            Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow()

            ' When the table's columns do not carry the selected item names, columns from 1 on are
            ' renamed in list order, and column 0 stays RecordIndex.
            If Not Me.m_dtObjTableDB.Columns.Contains(m_strListDBTableColumnsNames(0)) Then

                For I As Integer = 1 To Me.m_dtObjTableDB.Columns.Count - 1

                    Me.m_dtObjTableDB.Columns(I).ColumnName = m_strListDBTableColumnsNames(I - 1)
                Next
            End If


            Me.m_objTableRecordToAdd("RecordIndex") = Me.m_objQueueRecord.RecordIndex
            Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd("RecordIndex")))

            For J As Integer = 0 To m_strListDBTableColumnsNames.Length - 1 Step 1

                Try

                    ' A failing cell is left at its default and the rest of the row is still
                    ' filled.
                    Me.m_objTableRecordToAdd(m_strListDBTableColumnsNames(J)) = Me.m_objQueueRecord.ListItemsData(J).Value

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

        CreateHistoryDBTable()

        Me.m_dtObjTableDB.TableName = Me.m_strTableName

        ' Each record holds a four-byte index plus four bytes per selected item. Example: 6 items
        ' give 28 bytes, matching how CopyData steps through a block.
        Me.struct_size = Me.m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count * 4 + 4

        Me.m_intRecordSize = Me.struct_size
    End Sub

    Public Overrides Function VerifyRelatedTableData(HistorySetupSavedData As Object, Optional HistorySetupLastColectData As DataTable = Nothing) As Boolean

        '2. Check the received historyTable definitions from the HP Are mach the saved setup in the controller.


        Dim NumberOfSelectedItems As Integer = 0
        ' Row 0 must exist. "YES" is matched in any letter case, and each such cell counts as one
        ' selected item.
        For I As Integer = 0 To HistorySetupSavedData.Columns.Count - 1
            If HistorySetupSavedData.Rows(0)(I).ToString.ToUpper = "YES" Then

                NumberOfSelectedItems += 1
            End If
        Next

        ' Only the counts are compared, not which items are selected. Without last-collect data
        ' the result is always False. Example: saved cells "YES", "no", "Yes" count 2, so the
        ' selected list must also hold 2.
        If NumberOfSelectedItems = Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count Then
            If HistorySetupLastColectData Is Nothing Then

                Return False
            Else
                NumberOfSelectedItems = 0

                For I As Integer = 0 To HistorySetupLastColectData.Columns.Count - 1
                    If HistorySetupLastColectData.Rows(0)(I).ToString.ToUpper = "YES" Then

                        NumberOfSelectedItems += 1
                    End If
                Next

                If NumberOfSelectedItems = Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else

            'PC Requested items does not equall to the items definition that was set in the HP
            Return False

        End If



    End Function

    Private Structure HistoryViewRecordData
        Public RecordIndex As UInteger
        Public ListItemsData As List(Of SensorsLogItemsDefinition_Struct)

        ''' <summary>
        ''' Visual Basic structures cannot declare a parameterless constructor, so the unused
        ''' argument is what lets New create the item list, and CopyData's New
        ''' HistoryViewRecordData(0) never starts with a Nothing list.
        ''' </summary>
        Public Sub New(dummy As Integer)
            ListItemsData = New List(Of SensorsLogItemsDefinition_Struct)
        End Sub

        Public Sub SetItemsList(ListOfItems As List(Of SensorsLogItemsDefinition_Struct))
            ' The record takes the caller's list object itself, so later changes to that list show
            ' in the record.
            ListItemsData = ListOfItems
        End Sub
    End Structure

    Public Delegate Function IntegerCondition(value As Integer) As Boolean
End Class
