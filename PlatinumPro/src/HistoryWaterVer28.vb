' Decodes water-meter history records that arrive in blocks, stores them as rows of a data table
' and builds the per-meter column metadata used for display. InitializeTable must run first,
' because it reads how many water meters a group can hold, and that count sets the column names,
' the record size and every per-meter loop. CopyData unpacks each record in a block and queues it,
' and AddReceivedRecordToDB later dequeues one record per call and writes it as a row, scaling raw
' readings by a tenth. From memory version 18, a water-per-bird value is added to both the record
' layout and the columns.
Imports DalnoMex
Imports System.Data
Imports SolnoLio

Public Class HistoryWaterVer28
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Original column positions dropped by RemoveUnusedColumns, which RemoveUnusedMDTRows then
    ''' uses to drop the matching metadata rows, so RemoveUnusedColumns has to run first.
    ''' </summary>
    Private m_lstRemovedColumnIndexes As List(Of Integer)
    ''' <summary>
    ''' Number of water-meter slots in every record, which sets how many per-meter values CopyData
    ''' reads and how many Water_n columns exist.
    ''' </summary>
    Private m_intMaxWaterMeterInGroup As Int16

    ''' <summary>
    ''' One decoded record, with one entry per meter slot in each list. The member order here is not
    ''' the wire order, which CopyData alone defines.
    ''' </summary>
    Private Structure WaterHistoryRecordData
        Dim GrowthDay As Int16
        Dim RecordIndex As UInt16
        Dim ChangeTotal As Int16
        Dim m_listChangeWater
        Dim m_listWater
        Dim TotalDrink As UInt32
        Dim Cooling As UInt32
        Dim Fogger As UInt32
        Dim Flushing As UInt32
        Dim TotalWater As UInt32
        Dim WaterPerBird As Single
    End Structure 'WaterHistoryRecordData

    Public Sub New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New WaterHistoryRecordData
        m_strTableName = "Water"
        select_last_row = True
        m_intTableCommandID = 324
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Set before SetDBTablesColumnsNames and the size calculation below, since both depend on
        ' it.
        m_intMaxWaterMeterInGroup = m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter", CType(0, TypeOfIO))

        'Set the names of the columns.
        SetDBTablesColumnsNames()

        'Initilizing the memebers before measuring structure size.
        m_objHistoryRecord.m_listChangeWater = New List(Of Int16)
        m_objHistoryRecord.m_listWater = New List(Of UInt32)
        struct_size = sizeof(m_objHistoryRecord)
        ' Each meter slot adds a 2-byte Int16 change value and a 4-byte UInt32 reading, so four
        ' meters add 8 + 16 = 24 bytes to the record size.
        struct_size += 2 * m_intMaxWaterMeterInGroup
        struct_size += 4 * m_intMaxWaterMeterInGroup

        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        DisposeObject(m_objHistoryRecord)

    End Sub 'InitializeTable

    Public Sub SetDBTablesColumnsNames()
        Dim strDaily As String = "Daily"
        Dim strChange As String = "Change"
        Dim strBase As String = "Water_"
        Dim strItem As String = ""

        ' WaterPerBird is present only from memory version 18, which matches the conditional read
        ' in CopyData and the conditional write in AddReceivedRecordToDB.
        If MemoryVersion < 18 Then
            m_strListDBTableColumnsNames.AddRange({"TotalDrinkDaily", "TotalDrinkChange"})
        Else
            m_strListDBTableColumnsNames.AddRange({"TotalDrinkDaily", "TotalDrinkChange", "WaterPerBird"})
        End If
        ' With two meters and version 18 or later, the names come out as TotalDrinkDaily,
        ' TotalDrinkChange, WaterPerBird, Water_1Daily, Water_1Change, Water_2Daily,
        ' Water_2Change, TotalWater, Coolpad, Fogger, Flushing. AddReceivedRecordToDB builds the
        ' same Water_n keys.
        For i As Integer = 0 To m_intMaxWaterMeterInGroup - 1
            strItem = strBase & CStr(i + 1) & strDaily
            m_strListDBTableColumnsNames.Add(strItem)

            strItem = strBase & CStr(i + 1) & strChange
            m_strListDBTableColumnsNames.Add(strItem)
        Next

        m_strListDBTableColumnsNames.AddRange({"TotalWater", "Coolpad", "Fogger", "Flushing"})
    End Sub 'SetDBTablesColumnsNames

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim buffer_index As Integer = 1
        Dim waterChangeItem As Short
        Dim waterItem As UInt32
        ' Per record, the wire order is GrowthDay, RecordIndex, one Int16 change per meter,
        ' ChangeTotal, one UInt32 reading per meter, five UInt32 totals, then WaterPerBird from
        ' version 18. The shared buffer_index is the position carried across all records in the
        ' block.
        For index As Integer = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New WaterHistoryRecordData
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, buffer_index)

            ' Fresh lists per record, so queued records do not share per-meter entries.
            m_objHistoryRecord.m_listChangeWater = New List(Of Int16)
            m_objHistoryRecord.m_listWater = New List(Of UInt32)
            For i As Integer = 0 To m_intMaxWaterMeterInGroup - 1
                ElementConverterA(conv_buf, waterChangeItem, data_direction, buffer_index)
                m_objHistoryRecord.m_listChangeWater.Add(waterChangeItem)
            Next

            ElementConverterA(conv_buf, m_objHistoryRecord.ChangeTotal, data_direction, buffer_index)
            For i As Integer = 0 To m_intMaxWaterMeterInGroup - 1
                ElementConverterA(conv_buf, waterItem, data_direction, buffer_index)
                m_objHistoryRecord.m_listWater.Add(waterItem)
            Next

            ElementConverterA(conv_buf, m_objHistoryRecord.TotalDrink, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Cooling, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Fogger, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Flushing, data_direction, buffer_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.TotalWater, data_direction, buffer_index)
            If MemoryVersion >= 18 Then
                ElementConverterA(conv_buf, m_objHistoryRecord.WaterPerBird, data_direction, buffer_index)
            End If
            ' After the loop, this holds the RecordIndex of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            'Data is added to queue.
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
        ' Hands the final buffer position back to the base class.
        m_intHistoryIndex = buffer_index
    End Sub 'CopyData

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Return AddHistoryDevicesRowsToMDT(m_intMaxWaterMeterInGroup, "WaterMeter", Nothing)
    End Function 'PrepareMDT

    Protected Overrides Function AddHistoryDevicesRowsToMDT(ByVal numberOfDevices As Integer, historyDeviceName As String, Optional headerIndexes As List(Of Integer) = Nothing) As Boolean
        Dim newMDTRow As DataRow
        Dim dawRow As DataRow
        Dim changeRow As DataRow

        ' Template rows: the first metadata row whose FieldName contains both Water and Daily, and
        ' the first containing both Water and Change. They are cloned once per meter and then
        ' removed.
        dawRow = MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", _
                                                   "FieldName", "Water", "Daily")).FirstOrDefault
        changeRow = MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", _
                                                      "FieldName", "Water", "Change")).FirstOrDefault
        Dim strKey As String
        Dim initialColumn As Integer = CInt(dawRow("FromCol"))
        Dim newMDTRowIndex As Integer = 0
        'Add the device rows:
        For i As Integer = 0 To numberOfDevices - 1
            Try
                Dim name As Object = dawRow("FieldName")
                newMDTRow = MetadataTable.NewRow
                ' For meter 1, the clone's FieldName gains "_1", its GroupName becomes "Water 1"
                ' and the LangKey suffix WaterHistoryColumnHeader_Water_Daily becomes
                ' WaterHistoryColumnHeader_Water_Daily1.
                newMDTRow.ItemArray = dawRow.ItemArray.Clone
                newMDTRow("FieldName") = String.Concat(name, "_", i + 1)
                newMDTRow("FromCol") = initialColumn + newMDTRowIndex
                newMDTRow("ToCol") = initialColumn + newMDTRowIndex
                newMDTRow("GroupName") = "Water " & (i + 1).ToString
                strKey = dawRow("LangKey")
                strKey = strKey.Replace("WaterHistoryColumnHeader_Water_Daily", "WaterHistoryColumnHeader_Water_Daily" & (i + 1))
                newMDTRow("LangKey") = strKey
                MetadataTable.Rows.InsertAt(newMDTRow, initialColumn + increase(newMDTRowIndex))

                name = changeRow("FieldName")
                newMDTRow = MetadataTable.NewRow
                newMDTRow.ItemArray = changeRow.ItemArray.Clone
                newMDTRow("FieldName") = String.Concat(name, "_", i + 1)
                newMDTRow("FromCol") = initialColumn + newMDTRowIndex
                newMDTRow("ToCol") = initialColumn + newMDTRowIndex
                newMDTRow("GroupName") = "Water " & (i + 1).ToString
                strKey = changeRow("LangKey")
                strKey = strKey.Replace("WaterHistoryColumnHeader_Water_Change", "WaterHistoryColumnHeader_Water_Change" & (i + 1))
                newMDTRow("LangKey") = strKey
                MetadataTable.Rows.InsertAt(newMDTRow, initialColumn + increase(newMDTRowIndex))
            Catch ex As Exception
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, CInt(m_intTableCommandID), ex.ToString, 0, False, "", Nothing, CType(0, RNBL_ERRORS_CODES), Nothing)
                Return False
            End Try
        Next
        ' Removing the templates leaves only the numbered per-meter rows.
        MetadataTable.Rows.Remove(dawRow)
        MetadataTable.Rows.Remove(changeRow)
        Return True
    End Function

    Protected Overrides Sub AddReceivedRecordToDB()
        Dim strChange As String = "Change"
        Dim strDaily As String = "Daily"
        Dim strBase As String = "Water_"
        Dim strItem As String = ""

        ' Takes the oldest queued record, so each call writes exactly one row.
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        ' Records which RecordIndex values were written during this pass.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        ' A change value of -1 or 255 is shown as not available instead of a number. The per-meter
        ' change columns below follow the same rule.
        m_objTableRecordToAdd("TotalDrinkChange") = IIf((m_objQueueRecord.ChangeTotal = -1 Or m_objQueueRecord.ChangeTotal = 255), LANG_KEY_NA, m_objQueueRecord.ChangeTotal)
        If MemoryVersion >= 18 Then
            m_objTableRecordToAdd("WaterPerBird") = WaterToView(m_objQueueRecord.WaterPerBird / 10.0)
        End If
        For i As Integer = 0 To m_intMaxWaterMeterInGroup - 1
            strItem = strBase & CStr(i + 1) & strChange
            m_objTableRecordToAdd(strItem) = IIf((m_objQueueRecord.m_listChangeWater(i) = -1 Or m_objQueueRecord.m_listChangeWater(i) = 255), LANG_KEY_NA, m_objQueueRecord.m_listChangeWater(i))
        Next
        For i As Integer = 0 To m_intMaxWaterMeterInGroup - 1
            strItem = strBase & CStr(i + 1) & strDaily
            ' Raw readings are in tenths: a raw 1234 is passed to WaterToView as 123.4.
            m_objTableRecordToAdd(strItem) = WaterToView(m_objQueueRecord.m_listWater(i) / 10)
        Next
        m_objTableRecordToAdd("TotalDrinkDaily") = WaterToView(m_objQueueRecord.TotalDrink / 10)
        m_objTableRecordToAdd("Coolpad") = WaterToView(m_objQueueRecord.Cooling / 10)
        m_objTableRecordToAdd("Fogger") = WaterToView(m_objQueueRecord.Fogger / 10)
        m_objTableRecordToAdd("Flushing") = WaterToView(m_objQueueRecord.Flushing / 10)
        m_objTableRecordToAdd("TotalWater") = WaterToView(m_objQueueRecord.TotalWater / 10)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub 'AddReceivedRecordToDB

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As DalnoMex.Lang)
        ' Works on a copy, so RecordIndex is hidden from the grid but kept in the stored table.
        Dim ReturnValue As DataTable = m_dtObjTableDB.Copy
        If ReturnValue.Columns.Contains("RecordIndex") Then
            ReturnValue.Columns.Remove("RecordIndex")
        End If
        dg_table.CopyOverRows(ReturnValue)
    End Sub 'ConvertDataFromStructureToDataTable

    ''' <summary>
    ''' Drops display columns whose every value is empty: N/A for Change columns, 0 for the others.
    ''' Column 3 is the first one checked, and RecordIndex is removed beforehand.
    ''' </summary>
    Private Sub RemoveUnusedColumns(ByVal dataTable As DataTable)
        Dim colValue As String
        Dim columnUnused As Boolean = True
        Dim removedColumnIndex As Integer = 0

        If dataTable.Columns.Contains("RecordIndex") Then dataTable.Columns.Remove("RecordIndex")
        m_lstRemovedColumnIndexes = New List(Of Integer)
        For i As Integer = 3 To dataTable.Columns.Count - 1
            columnUnused = True
            ' Each removal shifts later columns left, so the offset maps original column i to its
            ' current position. If columns 4 and 5 are both empty, column 4 is removed first and
            ' then original column 5 is found at position 4.
            If dataTable.Columns(i - removedColumnIndex).ColumnName.Contains("Change") Then
                colValue = "N/A"
            Else
                colValue = "0"
            End If
            ' With no rows this loop never runs, so every column from 3 on counts as unused and is
            ' removed.
            For j As Integer = 0 To dataTable.Rows.Count - 1
                If dataTable.Rows(j)(i - removedColumnIndex) <> colValue Then
                    columnUnused = False
                    Exit For
                End If
            Next
            If columnUnused Then
                dataTable.Columns.RemoveAt(i - removedColumnIndex)
                m_lstRemovedColumnIndexes.Add(i)
                removedColumnIndex += 1
            End If
        Next
        ' Keeps the table's column count in step with the removals.
        m_intTableTotalColumns -= removedColumnIndex
    End Sub

    Private Sub RemoveUnusedMDTRows()
        ' Removing from the highest index down keeps the lower indexes still to be removed
        ' pointing at the right rows.
        m_lstRemovedColumnIndexes.Reverse()
        For i As Integer = 0 To m_lstRemovedColumnIndexes.Count - 1
            MetadataTable.Rows.RemoveAt(m_lstRemovedColumnIndexes(i))
        Next
        ' Renumbers the remaining metadata so each row maps to its own column position.
        For i As Integer = 0 To MetadataTable.Rows.Count - 1
            MetadataTable.Rows(i)("FromCol") = i
            MetadataTable.Rows(i)("ToCol") = i
        Next
    End Sub

End Class 'HistoryWaterVer28
