' Keeps the water history table for a group of water meters: it sizes each record by the number of
' meters per group, names the database columns, reads raw record blocks into structures and turns
' each queued structure into a database row with scaled volumes. InitializeTable must run first,
' because it sets m_intMaxWaterMeterInGroup, which the column naming, record reading, row building
' and metadata expansion all use as the meter count. CopyData fills m_objRecordsQueue, and
' AddReceivedRecordToDB takes one record from it per call. In the metadata table, the single Water
' Daily and Water Change template rows are replaced by one pair per meter, and two private helpers
' can drop columns that hold only empty values and then renumber the metadata rows to match.
Imports DalnoMex



Public Class HistoryWaterVer33
    Inherits cPlatinumProHistoryTable
    ' Water
    Public Sub New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New WaterHistoryRecordData
        m_strTableName = "Water"
        select_last_row = True
        m_intTableCommandID = 324
    End Sub
#Region "History Record Data Structure"
    ''' <summary>
    ''' In-memory form of one record. The byte order is set by the call order in CopyData, not by
    ''' this declaration; there the per-meter change values come before ChangeTotal.
    ''' </summary>
    Private Structure WaterHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        Public ChangeTotal As Short
        ''' <summary>
        ''' Declared without a type, so these two fields hold Object; CopyData stores a List(Of
        ''' Short) here and a List(Of UInteger) in m_listWater, each with one entry per meter.
        ''' </summary>
        Public m_listChangeWater
        Public m_listWater

        Public TotalDrink As UInteger
        Public Cooling As UInteger
        Public Fogger As UInteger
        Public Flushing As UInteger
        Public TotalWater As UInteger
        Public WaterPerBird As Single
        Public WaterFeedRate As Single
    End Structure
#End Region

#Region "History Table Metadata Parameters"
    ' Add here indexes data from the Metadata
    Dim m_lstRemovedColumnIndexes As List(Of Integer)
    ''' <summary>
    ''' Meters per group. The record size, the column names, the per-record reading loops and the
    ''' metadata rows must all use this same count.
    ''' </summary>
    Private m_intMaxWaterMeterInGroup As Short
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The meter count is read right after the base setup because the column names and the
        ' record size below both depend on it.
        m_intMaxWaterMeterInGroup = m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter")

        SetDBTablesColumnsNames()
        m_objHistoryRecord.m_listChangeWater = New List(Of Short)
        m_objHistoryRecord.m_listWater = New List(Of UInteger)
        ' Adds 2 bytes per meter for the Short change values and 4 per meter for the UInteger
        ' readings; with 3 meters that is 6 + 12 = 18 bytes on top of the structure size.
        struct_size = sizeof(m_objHistoryRecord) + (2 * m_intMaxWaterMeterInGroup) + (4 * m_intMaxWaterMeterInGroup)
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        DisposeObject(m_objHistoryRecord)
    End Sub
    ''' <summary>
    ''' The per-meter names sit between the two fixed groups; with 2 meters the order is
    ''' TotalDrinkDaily, TotalDrinkChange, WaterFeedRate, WaterPerBird, Water_1Daily, Water_1Change,
    ''' Water_2Daily, Water_2Change, TotalWater, Coolpad, Fogger, Flushing.
    ''' </summary>
    Public Sub SetDBTablesColumnsNames()
        Dim strWaterDaily As String = "Daily"
        Dim strWaterChange As String = "Change"
        Dim strSetWaterName As String = "Water_"
        Dim strTempColumnsName As String = ""
        m_strListDBTableColumnsNames.AddRange(New String() {
                        "TotalDrinkDaily", "TotalDrinkChange", "WaterFeedRate", "WaterPerBird"})
        For intIndexColumn As Integer = 0 To m_intMaxWaterMeterInGroup - 1
            strTempColumnsName = strSetWaterName & CStr(intIndexColumn + 1) & strWaterDaily
            m_strListDBTableColumnsNames.Add(strTempColumnsName)
            strTempColumnsName = strSetWaterName & CStr(intIndexColumn + 1) & strWaterChange
            m_strListDBTableColumnsNames.Add(strTempColumnsName)
        Next
        m_strListDBTableColumnsNames.AddRange(New String() {
                        "TotalWater", "Coolpad", "Fogger", "Flushing"})
    End Sub
#End Region
#Region "Convert Table history"
    ''' <summary>
    ''' Converts m_intNofRecordsInBlock records back to back through conv_buf, passing int_index to
    ''' every conversion as the running position. The call order is the record layout: GrowthDay,
    ''' RecordIndex, one Short per meter, ChangeTotal, one UInteger per meter, five UInteger totals,
    ''' then two Singles.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim int_index As Integer = 1
        Dim short_water_change_val As Short
        Dim uint_water_val As UInteger
        For record_index = 0 To m_intNofRecordsInBlock - 1
            ' Each record gets a new structure and new lists, so queued records never share list
            ' objects.
            m_objHistoryRecord = New WaterHistoryRecordData
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, int_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, int_index)
            m_objHistoryRecord.m_listChangeWater = New List(Of Short)
            m_objHistoryRecord.m_listWater = New List(Of UInteger)
            For intIndexChange As Integer = 0 To m_intMaxWaterMeterInGroup - 1
                ' One scratch variable is reused for every reading; Add stores its current Short
                ' value, so each entry keeps its own reading.
                ElementConverterA(conv_buf, short_water_change_val, data_direction, int_index)
                m_objHistoryRecord.m_listChangeWater.Add(short_water_change_val)
            Next

            ElementConverterA(conv_buf, m_objHistoryRecord.ChangeTotal, data_direction, int_index)
            For intIndexWater As Integer = 0 To m_intMaxWaterMeterInGroup - 1
                ElementConverterA(conv_buf, uint_water_val, data_direction, int_index)
                m_objHistoryRecord.m_listWater.Add(uint_water_val)
            Next

            ElementConverterA(conv_buf, m_objHistoryRecord.TotalDrink, data_direction, int_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Cooling, data_direction, int_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Fogger, data_direction, int_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.Flushing, data_direction, int_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.TotalWater, data_direction, int_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.WaterPerBird, data_direction, int_index)
            ElementConverterA(conv_buf, m_objHistoryRecord.WaterFeedRate, data_direction, int_index)
            ' After the loop this holds the RecordIndex of the block's last record.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
        ' Stores the position reached after the final record for later use.
        m_intHistoryIndex = int_index
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' Expands the metadata for every meter in the group, with no extra header indexes.
        Return AddHistoryDevicesRowsToMDT(m_intMaxWaterMeterInGroup, "WaterMeter", Nothing)
    End Function
#End Region
#Region "TableDataGrid ADD Rows Data"
    Protected Overrides Function AddHistoryDevicesRowsToMDT(ByVal numberOfDevices As Integer, ByVal historyDeviceName As String, Optional ByVal headerIndexes As List(Of Integer) = Nothing) As Boolean
        ' Get Water Daily And Change Row
        Dim WaterDailyRow As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", "FieldName", "Water", "Daily")).FirstOrDefault
        Dim WaterChangeRow As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%' AND {0} like '%{2}%'", "FieldName", "Water", "Change")).FirstOrDefault
        Dim fieldName As Object
        Dim strLang As String
        Dim intColNumber As Integer = WaterDailyRow("FromCol")
        Dim shtColumnIncreaseIndex As Integer = 0

        For intIndex = 0 To numberOfDevices - 1
            Try
                fieldName = WaterDailyRow("FieldName")
                Dim newRow As DataRow = MetadataTable.NewRow
                ' The clone copies every template value; only the name, the column numbers, the
                ' group and the language key are then changed for this meter.
                newRow.ItemArray = CType(WaterDailyRow.ItemArray.Clone(), Object())
                newRow("FieldName") = fieldName & "_" & (intIndex + 1)
                newRow("FromCol") = intColNumber + shtColumnIncreaseIndex
                newRow("ToCol") = intColNumber + shtColumnIncreaseIndex

                newRow("GroupName") = "Water " & (intIndex + 1).ToString

                strLang = CStr(WaterDailyRow("LangKey"))
                ' For the second meter (intIndex 1), "WaterHistoryColumnHeader_Water_Daily"
                ' becomes "WaterHistoryColumnHeader_Water_Daily2".
                strLang = strLang.Replace("WaterHistoryColumnHeader_Water_Daily", "WaterHistoryColumnHeader_Water_Daily" & CType(intIndex + 1, String))
                newRow("LangKey") = strLang
                ' Column numbers and the insert position both come from the template's FromCol
                ' plus the shared counter passed to increase, so each meter's Daily and Change
                ' rows are placed in sequence.
                MetadataTable.Rows.InsertAt(newRow, intColNumber + increase(shtColumnIncreaseIndex))


                fieldName = WaterChangeRow("FieldName")
                newRow = MetadataTable.NewRow
                newRow.ItemArray = CType(WaterChangeRow.ItemArray.Clone(), Object())
                newRow("FieldName") = fieldName & "_" & (intIndex + 1)
                newRow("FromCol") = intColNumber + shtColumnIncreaseIndex
                newRow("ToCol") = intColNumber + shtColumnIncreaseIndex

                newRow("GroupName") = "Water " & (intIndex + 1).ToString

                strLang = WaterChangeRow("LangKey")
                strLang = strLang.Replace("WaterHistoryColumnHeader_Water_Change", "WaterHistoryColumnHeader_Water_Change" & CType(intIndex + 1, String))
                newRow("LangKey") = strLang
                MetadataTable.Rows.InsertAt(newRow, intColNumber + increase(shtColumnIncreaseIndex))
            Catch ex As Exception
                ' Returns False at once; rows inserted for earlier meters stay in place and the
                ' templates are not removed.
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
                Return False
            End Try
        Next

        ' The templates are removed only after a full pass, so with zero meters the templates
        ' simply disappear.
        MetadataTable.Rows.Remove(WaterDailyRow)
        MetadataTable.Rows.Remove(WaterChangeRow)
        Return True
    End Function
    ''' <summary>
    ''' Takes one queued record and writes it as one database row. Column names must match those
    ''' built in SetDBTablesColumnsNames.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        Dim strChangeColumnName As String = "Change"
        Dim strDailyColumnName As String = "Daily"
        Dim strSetWaterName As String = "Water_"
        Dim strTempColumnsName As String = ""
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        ' GrowthDay and RecordIndex are written by column position (1 and 2), not by name.
        m_objTableRecordToAdd(1) = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd(2) = m_objQueueRecord.RecordIndex
        ' Add Record Index to List
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd(2)))

        ' Check for -1 values
        m_objTableRecordToAdd("TotalDrinkChange") = IIf(m_objQueueRecord.ChangeTotal = -1 Or m_objQueueRecord.ChangeTotal = &HFF,
                                LANG_KEY_NA,
                                m_objQueueRecord.ChangeTotal)
        ' The feed rate is stored as received; the volume fields below are divided by 10 first.
        m_objTableRecordToAdd("WaterFeedRate") = m_objQueueRecord.WaterFeedRate
        ' A stored 1234 becomes 123.4 before WaterToView formats it.
        m_objTableRecordToAdd("WaterPerBird") = WaterToView(m_objQueueRecord.WaterPerBird / 10)

        For intIndexChange As Integer = 0 To m_intMaxWaterMeterInGroup - 1
            strTempColumnsName = strSetWaterName & CStr(intIndexChange + 1) & strChangeColumnName
            ' A change value of -1 or 255 is shown as LANG_KEY_NA instead of a number.
            m_objTableRecordToAdd(strTempColumnsName) = IIf(m_objQueueRecord.m_listChangeWater(intIndexChange) = -1 Or m_objQueueRecord.m_listChangeWater(intIndexChange) = 255,
                                        LANG_KEY_NA,
                                        m_objQueueRecord.m_listChangeWater(intIndexChange))
        Next
        For intIndexWater As Integer = 0 To m_intMaxWaterMeterInGroup - 1
            strTempColumnsName = strSetWaterName & CStr(intIndexWater + 1) & strDailyColumnName
            m_objTableRecordToAdd(strTempColumnsName) = WaterToView(m_objQueueRecord.m_listWater(intIndexWater) / 10)
        Next

        m_objTableRecordToAdd("TotalDrinkDaily") = WaterToView(m_objQueueRecord.TotalDrink / 10)
        m_objTableRecordToAdd("Coolpad") = WaterToView(m_objQueueRecord.Cooling / 10)
        m_objTableRecordToAdd("Fogger") = WaterToView(m_objQueueRecord.Fogger / 10)
        m_objTableRecordToAdd("Flushing") = WaterToView(m_objQueueRecord.Flushing / 10)
        m_objTableRecordToAdd("TotalWater") = WaterToView(m_objQueueRecord.TotalWater / 10)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable,
                                                 ByVal SelectedLanguage As Lang)
        ' Works on a copy so that dropping RecordIndex for display leaves m_dtObjTableDB
        ' unchanged.
        Dim dataTable As DataTable = m_dtObjTableDB.Copy
        If dataTable.Columns.Contains("RecordIndex") Then
            dataTable.Columns.Remove("RecordIndex")
        End If

        dg_table.CopyOverRows(dataTable)
    End Sub
    ''' <summary>
    ''' Drops every column from index 3 on whose rows all equal "N/A" (for Change columns) or "0"
    ''' (for the rest), recording each removed column's original index.
    ''' </summary>
    Private Sub RemoveUnusedColumns(ByVal dataTable As DataTable)
        Dim bColumnHasValue As Boolean = True
        Dim shtRemovedColumnsAmount As Integer = 0
        Dim strCheckValue As String
        If dataTable.Columns.Contains("RecordIndex") Then
            dataTable.Columns.Remove("RecordIndex")
        End If
        m_lstRemovedColumnIndexes = New List(Of Integer)
        ' The upper bound is fixed when the loop starts, so intColumnIndex stays the original
        ' index; subtracting the removed count gives the column's current position. With columns 3
        ' and 4 both empty, column 3 is removed first, and original column 4 is then read at
        ' position 3.
        For intColumnIndex As Integer = 3 To dataTable.Columns.Count - 1
            bColumnHasValue = True
            If dataTable.Columns(intColumnIndex - shtRemovedColumnsAmount).ColumnName.Contains("Change") Then
                strCheckValue = "N/A"
            Else
                strCheckValue = "0"
            End If
            For intRowIndex As Integer = 0 To dataTable.Rows.Count - 1
                ' With no rows this check never runs, so every column from 3 on counts as empty
                ' and is removed.
                If dataTable.Rows(intRowIndex)(intColumnIndex - shtRemovedColumnsAmount) <> strCheckValue Then
                    bColumnHasValue = False
                    Exit For
                End If
            Next
            If bColumnHasValue Then
                ' remove column and its index from MDT columns Index
                dataTable.Columns.RemoveAt(intColumnIndex - shtRemovedColumnsAmount)
                m_lstRemovedColumnIndexes.Add(intColumnIndex)
                shtRemovedColumnsAmount += 1
            End If
        Next
        ' Keeps the column total in step with the columns just removed.
        m_intTableTotalColumns -= shtRemovedColumnsAmount
    End Sub
    ''' <summary>
    ''' Depends on m_lstRemovedColumnIndexes from RemoveUnusedColumns, and uses data-table column
    ''' indexes directly as metadata row indexes.
    ''' </summary>
    Private Sub RemoveUnusedMDTRows()
        ' Removing rows from the highest index down keeps the remaining indexes valid.
        m_lstRemovedColumnIndexes.Reverse()
        For intIndex As Integer = 0 To m_lstRemovedColumnIndexes.Count - 1
            MetadataTable.Rows.RemoveAt(m_lstRemovedColumnIndexes(intIndex))
        Next
        ' Renumbers FromCol and ToCol so each metadata row again points at its own position after
        ' the removals.
        For intIndex As Integer = 0 To MetadataTable.Rows.Count - 1
            MetadataTable.Rows(intIndex)("FromCol") = intIndex
            MetadataTable.Rows(intIndex)("ToCol") = intIndex
        Next
    End Sub
#End Region
End Class
