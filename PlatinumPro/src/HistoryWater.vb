' Decodes a controller's water history blocks into a queue of per-day records, turns each queued
' record into a row of the history DataTable, and builds per-meter display metadata.
' InitializeTable must run first: it sets the meter count that every later loop, column name and
' record size depends on. CopyData reads each record from conv_buf into m_objRecordsQueue, and
' AddReceivedRecordToDB dequeues one record per call and scales it into the named columns.
' MemoryVersion 18 and above adds a WaterPerBird field to both the buffer layout and the column
' list, so the two version checks must stay in step.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryWater
    Inherits cPlatinumProHistoryTable
    ''' <summary>
    ''' Filled by RemoveUnusedColumns with the column positions it dropped, counted before any
    ''' removal; RemoveUnusedMDTRows reads it, so it is Nothing until RemoveUnusedColumns has run.
    ''' </summary>
    Private m_lstRemovedColumnIndexes As List(Of Integer)
    ''' <summary>
    ''' Number of water meters per group; it sets the length of both per-meter lists, the number of
    ''' Water_n columns and part of struct_size.
    ''' </summary>
    Private m_intMaxWaterMeterInGroup As Short

    ''' <summary>
    ''' Field order here differs from the wire order read in CopyData: GrowthDay, RecordIndex, each
    ''' meter's change, ChangeTotal, each meter's water, TotalDrink, Cooling, Fogger, Flushing,
    ''' TotalWater, then WaterPerBird from version 18.
    ''' </summary>
    Private Structure WaterHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As UInt16
        Dim ChangeTotal As Short
        ''' <summary>
        ''' Declared without a type, so it holds whatever list CopyData assigns; that list is a
        ''' List(Of Int16).
        ''' </summary>
        Dim m_listChangeWater '*NofDevices - short
        ''' <summary>
        ''' Holds a List(Of UInt32) with one entry per meter, in meter order.
        ''' </summary>
        Dim m_listWater '*NofDevices  - unsigned integer
        Dim TotalDrink As UInt32
        Dim Cooling As UInt32
        Dim Fogger As UInt32
        Dim Flushing As UInt32
        Dim TotalWater As UInt32 'unsigned integer
        Dim WaterPerBird As Single 'FP1 single
    End Structure

    Public Sub New()
        MyBase.New()
        Me._ShowColumnsHeader = True
        ' A template instance is created here so that InitializeTable can measure it before any
        ' block is decoded.
        Me.m_objHistoryRecord = New WaterHistoryRecordData
        Me.m_strTableName = "Water"
        Me.select_last_row = True
        Me.m_intTableCommandID = 126
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intMaxWaterMeterInGroup = m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter", DalnoMex.TypeOfIO.Input)
        ' The column name list is filled before CreateHistoryDBTable is called.
        SetDBTablesColumnsNames()
        m_objHistoryRecord.m_listChangeWater = New List(Of System.Int16)
        m_objHistoryRecord.m_listWater = New List(Of System.UInt32)
        ' The per-meter lists add 2 bytes for each Int16 change and 4 bytes for each UInt32
        ' reading; with 3 meters this adds 6 + 12 = 18 bytes to the structure size.
        Me.struct_size = sizeof(Me.m_objHistoryRecord) + (2 * m_intMaxWaterMeterInGroup) + (4 * m_intMaxWaterMeterInGroup)

        Me.CreateHistoryDBTable()
        Me.m_intRecordSize = Me.struct_size
        DisposeObject(Me.m_objHistoryRecord)
    End Sub

    Public Sub SetDBTablesColumnsNames()
        Dim strDbTableColumnName As String = ""
        Dim ChangeWaterColumns As String = "Change"
        Dim WaterPerMeterColumns As String = "Daily"
        Dim WaterColumnName As String = "Water_"

        ' Older memory versions carry no WaterPerBird value, matching the version check in
        ' CopyData.
        If MyBase.MemoryVersion < 18 Then
            m_strListDBTableColumnsNames.AddRange({"TotalDrinkDaily", "TotalDrinkChange"})
        Else
            m_strListDBTableColumnsNames.AddRange({"TotalDrinkDaily", "TotalDrinkChange", "WaterPerBird"})
        End If
        ' With 2 meters this appends Water_1Daily, Water_1Change, Water_2Daily, Water_2Change, the
        ' same names AddReceivedRecordToDB builds.
        For I = 0 To m_intMaxWaterMeterInGroup - 1
            strDbTableColumnName = WaterColumnName & CStr(I + 1) & WaterPerMeterColumns
            m_strListDBTableColumnsNames.Add(strDbTableColumnName)
            strDbTableColumnName = WaterColumnName & CStr(I + 1) & ChangeWaterColumns
            m_strListDBTableColumnsNames.Add(strDbTableColumnName)
        Next
        m_strListDBTableColumnsNames.AddRange({"TotalWater", "Coolpad", "Fogger", "Flushing"})
    End Sub


    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim k As Integer = 1
        Dim current_value_change As Short
        Dim current_value_water As UInt32
        For j = 0 To Me.m_intNofRecordsInBlock - 1
            ' A fresh record with new lists is made for each record, so queued records never share
            ' list instances.
            Me.m_objHistoryRecord = New WaterHistoryRecordData
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, m_objHistoryRecord.GrowthDay, data_direction, k)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, m_objHistoryRecord.RecordIndex, data_direction, k)
            m_objHistoryRecord.m_listChangeWater = New List(Of System.Int16)
            m_objHistoryRecord.m_listWater = New List(Of System.UInt32)
            ' All change values come before ChangeTotal and all water values come after it;
            ' reordering these loops would misalign every later field.
            For i = 0 To m_intMaxWaterMeterInGroup - 1
                DalnoMex.Utilities.ElementConverterA(Me.conv_buf, current_value_change, data_direction, k)
                m_objHistoryRecord.m_listChangeWater.Add(current_value_change)
            Next
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, m_objHistoryRecord.ChangeTotal, data_direction, k)
            For i = 0 To m_intMaxWaterMeterInGroup - 1  'UInt32
                DalnoMex.Utilities.ElementConverterA(Me.conv_buf, current_value_water, data_direction, k)
                m_objHistoryRecord.m_listWater.Add(current_value_water)
            Next
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, m_objHistoryRecord.TotalDrink, data_direction, k)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, m_objHistoryRecord.Cooling, data_direction, k)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, m_objHistoryRecord.Fogger, data_direction, k)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, m_objHistoryRecord.Flushing, data_direction, k)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, m_objHistoryRecord.TotalWater, data_direction, k)
            If MyBase.MemoryVersion >= 18 Then
                DalnoMex.Utilities.ElementConverterA(Me.conv_buf, m_objHistoryRecord.WaterPerBird, data_direction, k)
            End If
            ' After the loop this holds the RecordIndex of the last record in the block.
            Me.m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)
            DisposeObject(Me.m_objHistoryRecord)
        Next
        Me.m_intHistoryIndex = k
    End Sub
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Return AddHistoryDevicesRowsToMDT(m_intMaxWaterMeterInGroup, "WaterMeter")
    End Function

    Protected Overrides Function AddHistoryDevicesRowsToMDT(numberOfDevices As Integer, historyDeviceName As String, Optional headerIndexes As List(Of Integer) = Nothing) As Boolean
        Dim detail As String
        Dim intTableHeaderFromColumnIndex As Integer
        Dim intInsertedRowsCount As Integer = 0
        Dim objFieldName As Object
        Dim rowWaterDaily As DataRow = Me.MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", "FieldName", "Water", "Daily")).FirstOrDefault()
        Dim rowWaterChange As DataRow = Me.MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", "FieldName", "Water", "Change")).FirstOrDefault()

        intTableHeaderFromColumnIndex = rowWaterDaily("FromCol")
        For i = 0 To numberOfDevices - 1
            Try
                objFieldName = rowWaterDaily("FieldName")
                Dim addingDeviceRowDaily As DataRow = Me.MetadataTable.NewRow
                addingDeviceRowDaily.ItemArray = CType(rowWaterDaily.ItemArray.Clone(), Object())

                ' For meter 2 the FieldName gets the suffix "_2", while the LangKey below gets a
                ' bare "2", as in WaterHistoryColumnHeader_Water_Daily2.
                addingDeviceRowDaily("FieldName") = objFieldName & "_" & i + 1
                ' The columns come from the template's FromCol plus the running count, and the
                ' same counter, passed through increase, sets the insert position.
                addingDeviceRowDaily("FromCol") = intTableHeaderFromColumnIndex + intInsertedRowsCount
                addingDeviceRowDaily("ToCol") = intTableHeaderFromColumnIndex + intInsertedRowsCount
                addingDeviceRowDaily("GroupName") = "Water " + (i + 1).ToString
                detail = rowWaterDaily("LangKey")
                detail = detail.Replace("WaterHistoryColumnHeader_Water_Daily", "WaterHistoryColumnHeader_Water_Daily" & i + 1)
                addingDeviceRowDaily("LangKey") = detail
                Me.MetadataTable.Rows.InsertAt(addingDeviceRowDaily, intTableHeaderFromColumnIndex + increase(intInsertedRowsCount))

                objFieldName = rowWaterChange("FieldName")
                Dim addingDeviceRowChange As DataRow = Me.MetadataTable.NewRow
                addingDeviceRowChange.ItemArray = CType(rowWaterChange.ItemArray.Clone(), Object())

                addingDeviceRowChange("FieldName") = objFieldName & "_" & i + 1
                addingDeviceRowChange("FromCol") = intTableHeaderFromColumnIndex + intInsertedRowsCount
                addingDeviceRowChange("ToCol") = intTableHeaderFromColumnIndex + intInsertedRowsCount
                addingDeviceRowChange("GroupName") = "Water " + (i + 1).ToString
                detail = rowWaterChange("LangKey")
                detail = detail.Replace("WaterHistoryColumnHeader_Water_Change", "WaterHistoryColumnHeader_Water_Change" & i + 1)
                addingDeviceRowChange("LangKey") = detail
                Me.MetadataTable.Rows.InsertAt(addingDeviceRowChange, intTableHeaderFromColumnIndex + increase(intInsertedRowsCount))
            Catch ex As Exception
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
                ' On failure the method returns before the template rows are removed, so any rows
                ' already inserted stay in the table.
                Return False
            End Try
        Next
        Me.MetadataTable.Rows.Remove(rowWaterDaily)
        Me.MetadataTable.Rows.Remove(rowWaterChange)
        Return True
    End Function
    ''' <summary>
    ''' Each call consumes exactly one queued record, so callers must invoke it once per record that
    ''' CopyData enqueued.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        Dim ChangeWaterColumns As String = "Change"
        Dim WaterPerMeterColumns As String = "Daily"
        Dim WaterColumnName As String = "Water_"

        Dim strDbTableColumnName As String = ""


        Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue
        Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow
        Me.m_objTableRecordToAdd("GrowthDay") = Me.m_objQueueRecord.GrowthDay
        Me.m_objTableRecordToAdd("RecordIndex") = Me.m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd("RecordIndex")))
        ' ChangeTotal is a Short, and a raw 0xFFFF reads as -1, which equals the Integer literal
        ' &HFFFFFFFF, so that value is stored as LANG_KEY_NA instead of a number.
        Me.m_objTableRecordToAdd("TotalDrinkChange") = IIf(Me.m_objQueueRecord.ChangeTotal = &HFFFFFFFF Or Me.m_objQueueRecord.ChangeTotal = &HFFFF, DalnoMex.Utilities.LANG_KEY_NA, Me.m_objQueueRecord.ChangeTotal)
        If Me.MemoryVersion >= 18 Then
            ' Raw values are in tenths: a stored 125 becomes 12.5 before WaterToView is applied.
            Me.m_objTableRecordToAdd("WaterPerBird") = WaterToView(Me.m_objQueueRecord.WaterPerBird / 10)
        End If
        For i = 0 To m_intMaxWaterMeterInGroup - 1
            strDbTableColumnName = WaterColumnName & CStr(i + 1) & ChangeWaterColumns

            ' A per-meter change of -1 or 255 is shown as LANG_KEY_NA; any other value is stored
            ' unchanged.
            Me.m_objTableRecordToAdd(strDbTableColumnName) = If(Me.m_objQueueRecord.m_listChangeWater(i) = &HFFFFFFFF OrElse Me.m_objQueueRecord.m_listChangeWater(i) = 255, DalnoMex.Utilities.LANG_KEY_NA, Me.m_objQueueRecord.m_listChangeWater(i))
        Next
        For I = 0 To m_intMaxWaterMeterInGroup - 1
            strDbTableColumnName = WaterColumnName & CStr(I + 1) & WaterPerMeterColumns
            ' Dividing the UInt32 by 10 yields a Double, so a reading of 1234 becomes 123.4.
            Me.m_objTableRecordToAdd(strDbTableColumnName) = WaterToView(Me.m_objQueueRecord.m_listWater(I) / 10)
        Next

        Me.m_objTableRecordToAdd("TotalDrinkDaily") = WaterToView(Me.m_objQueueRecord.TotalDrink / 10)
        Me.m_objTableRecordToAdd("Coolpad") = WaterToView(Me.m_objQueueRecord.Cooling / 10)
        Me.m_objTableRecordToAdd("Fogger") = WaterToView(Me.m_objQueueRecord.Fogger / 10)
        Me.m_objTableRecordToAdd("Flushing") = WaterToView(Me.m_objQueueRecord.Flushing / 10)
        Me.m_objTableRecordToAdd("TotalWater") = WaterToView(Me.m_objQueueRecord.TotalWater / 10)
        Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)
        DisposeObject(Me.m_objQueueRecord)
        DisposeObject(Me.m_objTableRecordToAdd)
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        ' The table is copied so that the stored table keeps RecordIndex while the grid receives
        ' the copy without it.
        Dim objTempDataTable = Me.m_dtObjTableDB.Copy

        If objTempDataTable.Columns.Contains("RecordIndex") Then objTempDataTable.Columns.Remove("RecordIndex")
        dg_table.CopyOverRows(objTempDataTable)
    End Sub

    ''' <summary>
    ''' Columns from position 3 onward are dropped when every row holds their placeholder, "N/A" for
    ''' Change columns and "0" for the others. The loop bound is fixed at the start, so offset
    ''' shifts i back onto the narrowed collection while the unshifted i is recorded. With no rows,
    ''' boolFlag stays True and every column from position 3 onward is removed.
    ''' </summary>
    Private Sub RemoveUnusedColumns(dataTable As DataTable)
        Dim boolFlag As Boolean = True
        Dim offset As Integer = 0
        Dim NA_Value As String
        If dataTable.Columns.Contains("RecordIndex") Then
            dataTable.Columns.Remove("RecordIndex")
        End If

        m_lstRemovedColumnIndexes = New List(Of Integer)
        For i = 3 To dataTable.Columns.Count - 1
            boolFlag = True
            If dataTable.Columns(i - offset).ColumnName.Contains("Change") Then
                NA_Value = "N/A"
            Else
                NA_Value = "0"
            End If

            For j = 0 To dataTable.Rows.Count - 1
                If dataTable.Rows(j)(i - offset) <> NA_Value Then
                    boolFlag = False
                    Exit For
                End If
            Next

            If boolFlag Then
                dataTable.Columns.RemoveAt(i - offset)
                ' Storing i instead of i - offset keeps the position the column had before any
                ' removal, which RemoveUnusedMDTRows relies on.
                m_lstRemovedColumnIndexes.Add(i)
                offset += 1
            End If
        Next
        m_intTableTotalColumns -= offset
    End Sub

    Private Sub RemoveUnusedMDTRows()
        ' Removing the highest positions first keeps the lower positions valid; Reverse works in
        ' place, so this must run only once per RemoveUnusedColumns.
        m_lstRemovedColumnIndexes.Reverse()
        For i = 0 To m_lstRemovedColumnIndexes.Count - 1
            Me.MetadataTable.Rows.RemoveAt(m_lstRemovedColumnIndexes(i))
        Next

        ' After the removals, each remaining metadata row is renumbered so that FromCol and ToCol
        ' equal its row position.
        For j = 0 To Me.MetadataTable.Rows.Count - 1
            Me.MetadataTable.Rows(j)("FromCol") = j
            Me.MetadataTable.Rows(j)("ToCol") = j
        Next
    End Sub

End Class
