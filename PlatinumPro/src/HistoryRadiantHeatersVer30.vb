' Stores the history of radiant heaters, where each record holds a growth day, a record index and
' a low and a high value for every heater. InitializeTable must run first, because it fixes the
' heater count that sizes the records, the database columns and the grid metadata. CopyData
' unpacks a received block into a queue of records, and AddReceivedRecordToDB drains that queue
' one row per call. For display, PrepareMDT expands the template metadata rows into one pair per
' heater, and ConvertDataFromStructureToDataTable drops column pairs from a copy of the table
' before filling the grid.
Imports DalnoMex

Public Class HistoryRadiantHeatersVer30
    Inherits cPlatinumProHistoryTable
    Dim TOTAL_RADIANT_HEATERS As Integer
    ''' <summary>
    ''' Rebuilt on every RemoveUnusedColumns call to hold the heater numbers whose Low/High pair was
    ''' kept; both lists always receive the same numbers.
    ''' </summary>
    Dim m_lstLowHeatersNotEmpty, m_lstHighHeatersNotEmpty As List(Of Integer)

    Private Structure RadiantHeatersHistoryRecordData
        Dim GrowthDay As Int16
        Dim RecordIndex As UInt16
        Dim Low() As Integer
        Dim High() As Integer

        ''' <summary>
        ''' ReDim takes an upper bound, so callers pass the heater count minus one; for 4 heaters
        ''' ReDim Low(3) gives indices 0 to 3.
        ''' </summary>
        Sub New(ByVal NofHeaters As Integer)
            ReDim Low(NofHeaters)
            ReDim High(NofHeaters)
        End Sub
    End Structure


    Public Sub New()
        MyBase.New()

        _ShowColumnsHeader = True

        m_strTableName = "Radiant Heaters"
        select_last_row = True
        m_intTableCommandID = 333
    End Sub

    ''' <summary>
    ''' Captured on the first RemoveUnusedColumns call, so later calls subtract removed columns from
    ''' the full count rather than from an already reduced one.
    ''' </summary>
    Private m_intMaxTableTotalColumns As Integer = 0


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        TOTAL_RADIANT_HEATERS = m_objDevicesGroupsManager.MaxDevicesInGroup("RadiantLow", 1)

        ' A sample record is built only so its size can be measured as the fixed per-record
        ' length.
        m_objHistoryRecord = New RadiantHeatersHistoryRecordData(TOTAL_RADIANT_HEATERS - 1)

        struct_size = Utilities.sizeof(m_objHistoryRecord)
        m_intRecordSize = struct_size

        DisposeObject(m_objHistoryRecord)

        ' Columns are added as Low_1, High_1, Low_2, High_2 and so on, which is the same
        ' interleaved order CopyData reads from the buffer.
        For i As Integer = 1 To TOTAL_RADIANT_HEATERS
            m_strListDBTableColumnsNames.Add("Low_" & i)
            m_strListDBTableColumnsNames.Add("High_" & i)
        Next

        CreateHistoryDBTable()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        'conversion of the record structure to the dynamic structure that include all the data block records
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim bufferPosition As Integer = 1

        For i As Integer = 0 To m_intNofRecordsInBlock - 1

            ' A fresh record is needed for every entry because Low and High are arrays, and a
            ' reused structure would leave every queued copy sharing the same arrays.
            m_objHistoryRecord = New RadiantHeatersHistoryRecordData(TOTAL_RADIANT_HEATERS - 1)

            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, bufferPosition)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, bufferPosition)

            ' The field order (GrowthDay, RecordIndex, then a Low and High pair per heater) must
            ' match the block layout exactly, or every later field is misread.
            For ii As Integer = 0 To TOTAL_RADIANT_HEATERS - 1
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Low(ii), data_direction, bufferPosition)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.high(ii), data_direction, bufferPosition)
            Next

            ' After the loop this holds the index of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)

            DisposeObject(m_objHistoryRecord)

        Next
        m_intHistoryIndex = bufferPosition

    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Dalnomex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Return AddHistoryDevicesRowsToMDT(TOTAL_RADIANT_HEATERS, "RadiantHeaters")

    End Function

    Protected Overrides Function AddHistoryDevicesRowsToMDT(ByVal numberOfDevices As Integer, ByVal historyDeviceName As String, Optional headerIndexes As List(Of Integer) = Nothing) As Boolean
        Dim FromCol As Integer, deviceRowData As DataRow
        ' The template rows are found by FieldName containing both "Device" and "Low" or "High";
        ' they are cloned per heater and then removed.
        Dim lowPart As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", "FieldName", "Device", "Low")).FirstOrDefault
        Dim highPart As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", "FieldName", "Device", "High")).FirstOrDefault
        FromCol = lowPart.Item("FromCol")

        Dim i2 As Integer = 0
        For i As Integer = 1 To numberOfDevices
            Try
                Dim fieldName = lowPart.Item("FieldName")
                ' The heading is the second underscore-separated part of the template's FieldName
                ' with "Device" removed, followed by the heater number.
                Dim firstHeading = fieldName.Split("_")(1).Replace("Device", "")

                deviceRowData = MetadataTable.NewRow
                deviceRowData.ItemArray = lowPart.ItemArray.Clone
                deviceRowData.Item("FieldName") = String.Concat(fieldName, "_", i)
                deviceRowData.Item("HeaderText") = String.Format("{0} {1}", firstHeading, i)
                deviceRowData.Item("MobileHeaderText") = String.Format("{0} {1}", firstHeading, i)
                ' Both rows of one heater take their FromCol and ToCol from i2 before increase(i2)
                ' is used as the insert position.
                deviceRowData.Item("FromCol") = FromCol + i2
                deviceRowData.Item("ToCol") = FromCol + i2
                deviceRowData.Item("GroupName") = String.Format("LangKey_Heater|| {0}", i.ToString)
                MetadataTable.Rows.InsertAt(deviceRowData, FromCol + increase(i2))

                fieldName = highPart.Item("FieldName")
                firstHeading = fieldName.Split("_")(1).Replace("Device", "")

                deviceRowData = MetadataTable.NewRow
                deviceRowData.ItemArray = highPart.ItemArray.Clone
                deviceRowData.Item("FieldName") = String.Concat(fieldName, "_", i)
                deviceRowData.Item("HeaderText") = String.Format("{0} {1}", firstHeading, i)
                deviceRowData.Item("MobileHeaderText") = String.Format("{0} {1}", firstHeading, i)
                deviceRowData.Item("FromCol") = FromCol + i2
                deviceRowData.Item("ToCol") = FromCol + i2
                deviceRowData.Item("GroupName") = String.Format("LangKey_Heater|| {0}", i.ToString)
                MetadataTable.Rows.InsertAt(deviceRowData, FromCol + increase(i2))


            Catch ex As Exception
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
                ' Returning here leaves any rows inserted so far in place and the two templates
                ' still in the table.
                Return False
            End Try
        Next

        ' Once every heater has its own rows, the templates are removed so they don't appear as
        ' columns.
        MetadataTable.Rows.Remove(lowPart)
        MetadataTable.Rows.Remove(highPart)

        Return True
    End Function
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))

        For i As Integer = 0 To TOTAL_RADIANT_HEATERS - 1
            ' The & operator binds more loosely than +, so i + 1 is computed first; for i = 0 the
            ' key is "Low_1".
            m_objTableRecordToAdd.Item("Low_" & i + 1) = FromNumToTime(m_objQueueRecord.Low(i))
            m_objTableRecordToAdd.Item("High_" & i + 1) = FromNumToTime(m_objQueueRecord.high(i))
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

        ' The stored table is copied so that removing columns affects only what the grid shows.
        Dim tempDBTable = m_dtObjTableDB.Copy
        RemoveUnusedColumns(tempDBTable)
        dg_table.CopyOverRows(tempDBTable)
    End Sub
    Private Sub RemoveUnusedColumns(ByVal dataTable As DataTable)
        Dim emptyLowColumn As Boolean = True, emptyHighColumn As Boolean = True, isEvenColumn As Boolean = False
        Dim amountOfColumnsToRemove As Integer = 0

        'Store the maximum amount of columns of the table, used by the conroller configuration when populating the one way and two way tables grid
        If m_intMaxTableTotalColumns = 0 Then
            m_intMaxTableTotalColumns = m_intTableTotalColumns
        End If

        If dataTable.Columns.Contains("RecordIndex") Then
            dataTable.Columns.Remove("RecordIndex")
        End If

        m_lstLowHeatersNotEmpty = New List(Of Integer)
        m_lstHighHeatersNotEmpty = New List(Of Integer)

        ' The bound is evaluated once, so removing columns does not shorten the loop. The offset
        ' keeps reads on the right column; for example, after the pair at i = 2 is removed, i = 3
        ' reads column 1, which is now Low_2. The loop starts at 1, so the first column is
        ' skipped, and every later name must have a number after its "_".
        For i As Integer = 1 To dataTable.Columns.Count - 1
            Dim columnName As String = dataTable.Columns(i - amountOfColumnsToRemove).ColumnName
            Dim columnNumber As Integer = columnName.Split("_")(1)
            For row As Integer = 0 To dataTable.Rows.Count - 1
                If columnName.Contains("High") Then
                    emptyHighColumn = False
                    Exit For
                End If
                emptyLowColumn = False
                Exit For
            Next

            If i Mod 2 = 0 Then
                isEvenColumn = True
            Else
                isEvenColumn = False
            End If

            If isEvenColumn Then
                If emptyHighColumn And emptyLowColumn Then
                    ' Both removals use the same index because the High column shifts into the Low
                    ' column's slot once Low is removed.
                    dataTable.Columns.RemoveAt(i - amountOfColumnsToRemove - 1)
                    dataTable.Columns.RemoveAt(i - amountOfColumnsToRemove - 1)
                    amountOfColumnsToRemove = amountOfColumnsToRemove + 2
                Else
                    m_lstHighHeatersNotEmpty.Add(columnNumber)
                    m_lstLowHeatersNotEmpty.Add(columnNumber)
                End If
                emptyLowColumn = True
                emptyHighColumn = True
            End If
        Next

        m_intTableTotalColumns = m_intMaxTableTotalColumns - amountOfColumnsToRemove


    End Sub
End Class
