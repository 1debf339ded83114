' Reads heater active-time history from a controller's history buffer and stores it as database
' rows, one row per growth day with one time column per heater. NewHistoryHeaters reads only
' heater 1 from its 2-byte controller records and fills the other heaters from related heater
' tables. LoadRelatedTableData queues one entry per row of those tables, and CopyData takes one
' entry for each controller record, so related data must be loaded before records are copied.
' NewHistoryHeaters_Ver8_13 reads a 14-byte record that holds the growth day and six heater times
' directly. In both classes, CopyData enqueues records and AddReceivedRecordToDB dequeues them
' into rows, while PrepareMDT expands one metadata template row into one row per heater.
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Heaters first part 1-3 (heater 1-6)
''' </summary>
Public Class NewHistoryHeaters
    Inherits HistoryBaseClass

    ''' <summary>
    ''' Count of heaters the table holds. It starts at 1 for heater 1, which is read from the
    ''' controller, and InitializeTable adds one per related table. It sets both the number of
    ''' columns and the size of each record's HeaterData array.
    ''' </summary>
    Dim m_intTotalHeaters As Integer
    ''' <summary>
    ''' FIFO of heater values taken from related tables, one entry per growth day. Index 0 of each
    ''' entry's HeaterData stays empty because heater 1 comes from the controller record.
    ''' </summary>
    Dim m_listObjSecondaryHeatersData As List(Of HeatersHistoryRecordData)

    ''' <summary>
    ''' Inner usage data - used to save data from other tables with the same time as Heaters table
    ''' </summary>
    Private Structure HeatersHistoryRecordData
        Dim GrowthDay As Short
        Dim HeaterData() As HistoryHeaterData

        ''' <summary>
        ''' ReDim takes an upper bound, so passing m_intTotalHeaters - 1 gives exactly
        ''' m_intTotalHeaters elements; for example, 3 heaters give indices 0 to 2.
        ''' </summary>
        Sub New(ByVal NofHeaters As Integer)
            ReDim HeaterData(NofHeaters)
        End Sub


        ''' <summary>
        ''' The enum value is used directly as the array index, so Heater1 maps to element 0.
        ''' </summary>
        Sub UpdateData(ByVal Heater As HeatersList, ByVal value As Short)
            Me.HeaterData(Heater).HeaterActiveTime = value
        End Sub
    End Structure

    Private Structure HistoryHeaterData
        Dim HeaterActiveTime As Short
    End Structure

    ''' <summary>
    ''' Result histories columns
    ''' </summary>
    ''' <remarks>
    ''' Heater1-6 - Heating Active Hours
    ''' </remarks>
    Private Enum HeatersList
        Heater1

        Heater2
        Heater3
        Heater4
        Heater5
        Heater6
    End Enum

    Sub New()
        ' Heaters tables use command ID 70, and related heater tables use the following IDs.
        Me.m_intTableCommandID = 70
        select_last_row = True
        ' Each controller record is a single 2-byte Short holding heater 1's active time. The
        ' growth day is not stored in it; CopyData derives it from the record's position.
        struct_size = 2

        m_intTotalHeaters = 1
        m_intRecordSize = Me.struct_size
        m_strTableName = "Heaters"
        m_strListDBTableColumnsNames.Add("Heater1")
        m_listObjSecondaryHeatersData = New List(Of HeatersHistoryRecordData)
    End Sub

    ''' <summary>
    ''' Moves the oldest queued related-table entry into the current record for heaters 2 to N. Each
    ''' call consumes one entry, so the list must hold at least one entry for every controller
    ''' record copied, in growth-day order.
    ''' </summary>
    Private Sub SetRowData()
        Dim heatersHistoryRecord0 As HeatersHistoryRecordData = m_listObjSecondaryHeatersData(0)
        m_listObjSecondaryHeatersData.RemoveAt(0)
        For n As Integer = 1 To m_intTotalHeaters - 1
            m_objHistoryRecord.UpdateData(n, heatersHistoryRecord0.HeaterData(n).HeaterActiveTime)
        Next
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
        ' RecordIndex is the record's byte offset in the controller buffer; for example, growth
        ' day 5 × 2-byte records = 10.
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))
        ' HeaterData has m_intTotalHeaters elements, so this fills Heater1 through HeaterN,
        ' matching the column names added in InitializeTable.
        For n As Integer = 0 To m_objQueueRecord.HeaterData.Length - 1
            m_objTableRecordToAdd.Item("Heater" & (n + 1).ToString) = Utilities.FromNumToTime(m_objQueueRecord.HeaterData(n).HeaterActiveTime)
        Next
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        CreateObjectReference("HistoryHeater2", True, True)
        CreateObjectReference("HistoryHeater3", True, True)
        ' Heaters 4 to 6 are referenced only for controller minor versions above 2; otherwise the
        ' table has three heaters.
        If CType(TablePreferncesSet, AC2000TablesPreferencesInitiatorObj).ControllerVersionMinor > 2 Then ' BRESTEP214 -> heater 1 - 6
            CreateObjectReference("HistoryHeater4", True, True)
            CreateObjectReference("HistoryHeater5", True, True)
            CreateObjectReference("HistoryHeater6", True, True)
        End If
        ' The heater count is the one controller heater plus one per related object, so columns
        ' and record arrays grow with the references made above.
        m_intTotalHeaters += _RelatedObjects.Count
        Dim indx = 2
        For n As Integer = 1 To m_intTotalHeaters - 1
            m_strListDBTableColumnsNames.Add("Heater" & indx)
            indx += 1
        Next
        ' Buffer size is a record count times the record size. Version 1 gives 500 × 2 = 1000
        ' bytes, versions 2 and 3 give 720, and any other version gives 598.
        Select Case Me.Table_Version
            Case 1 'Version 1.0 - Controller internal history buffer holds max 500 records
                m_intControllersHistoryBufferSizeInBytes = 500 * m_intRecordSize
            Case 2, 3 ' Version 2.0 / 3.0- Controller internal history buffer holds max 360 records
                m_intControllersHistoryBufferSizeInBytes = 360 * m_intRecordSize
            Case Else
                m_intControllersHistoryBufferSizeInBytes = 299 * m_intRecordSize
        End Select
        ' The table is created only after the column-name list is complete, because its columns
        ' come from that list.
        CreateHistoryDBTable()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim indx As Integer = 1
        Dim heater1 As Short
        For n As Integer = 0 To m_intNofRecordsInBlock - 1
            ' A new record is built on each pass, so every queued record has its own HeaterData
            ' array.
            m_objHistoryRecord = New HeatersHistoryRecordData(m_intTotalHeaters - 1)
            Utilities.ElementConverter(Me.conv_buf, heater1, data_direction, indx, IsBigEndian)
            m_objHistoryRecord.UpdateData(HeatersList.Heater1, heater1)
            Call SetRowData()
            ' The growth day is derived after the PC index advances. If the index was 0 before the
            ' first record, that record gets growth day 2 / 2 = 1.
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            m_objHistoryRecord.GrowthDay = m_intCurrentPCIndex / m_intRecordSize
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
    End Sub

    Public Overrides Sub LoadRelatedTableData()
        Dim heatersData As HeatersHistoryRecordData
        Dim index As Integer = 1
        ' One entry is built per row of the first related table. Every other related table is read
        ' at the same row n, so each needs at least as many rows.
        For n As Integer = 0 To _RelatedObjects(0).NumberOfRowData - 1
            index = 1
            heatersData = New HeatersHistoryRecordData(m_intTotalHeaters - 1)
            With heatersData
                For relatedIndex As Integer = 0 To _RelatedObjects.Count - 1
                    ' Related tables fill HeaterData from index 1 in the order of _RelatedObjects,
                    ' so the first related table becomes heater 2.
                    .HeaterData(index).HeaterActiveTime = _RelatedObjects(relatedIndex).HeaterActiveTime(n)
                    index += 1
                Next
            End With
            m_listObjSecondaryHeatersData.Add(heatersData)
        Next
        ' In case that the MDB file was updated and the user lost control on the machine

        ' If I already got the data, and in current block i'm getting the row 
        ' It means that the data in the MDB file has more data than the actual data
        ' In order to sync the data between the 2 sources, the MDB data is the correct data, so if there is no current block data - remove it from the second database
        If m_intCurrentPCIndex / m_intRecordSize > 0 Then
            ' Drops one leading entry per record already read. For example, a PC index of 20 with
            ' 2-byte records drops 10 entries, which puts the next entry CopyData needs at the
            ' head of the list. The Count check stops removal on a short list.
            For i As Integer = 0 To m_intCurrentPCIndex / m_intRecordSize - 1
                If m_listObjSecondaryHeatersData.Count > 0 Then
                    m_listObjSecondaryHeatersData.RemoveAt(0)
                End If
            Next
        End If
    End Sub


    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Return AddHistoryDevicesRowsToMDT(m_intTotalHeaters, "HistoryHeaters_HeaterDevice")
    End Function

    Protected Function AddHistoryDevicesRowsToMDT(ByVal numberOfDevices As Integer, ByVal historyDeviceName As String) As Boolean
        ' The template is the first metadata row whose FieldName contains the device name. It is
        ' copied once per heater and then removed.
        Dim deviceRow As Object = Me.MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", historyDeviceName)).FirstOrDefault
        Dim colIndex As Integer = CInt(deviceRow("FromCol"))
        Dim rowIndex As Object = Me.MetadataTable.Rows.IndexOf(deviceRow)
        Dim deviceName As Object = deviceRow("FieldName").ToString.Split("_"c)(0)
        Dim insertedCount As Integer = 0
        For n As Integer = 1 To numberOfDevices
            Try
                Dim fieldName As Object = historyDeviceName
                Dim newCol, newRow As Object
                ' Each copy gets its own column from successive Utilities.increase calls on
                ' colIndex, and FromCol and ToCol both point to that one column.
                newCol = Utilities.increase(colIndex)
                newRow = Me.MetadataTable.NewRow
                newRow.ItemArray = deviceRow.ItemArray.Clone
                newRow("FieldName") = String.Format("{0}{1}{2}", fieldName, "_", n)
                newRow("HeaderText") = "Heater " & n
                newRow("MobileHeaderText") = "Heater " & n
                newRow("FromCol") = newCol
                newRow("ToCol") = newCol
                ' Copies are inserted directly after the template in heater order, with
                ' insertedCount placing each one below the previous.
                Me.MetadataTable.Rows.InsertAt(newRow, rowIndex + 1 + Utilities.increase(insertedCount))
            Catch ex As Exception
                Utilities.WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
                Return False
            End Try
        Next
        ' Removing the template leaves only the numbered rows, for example
        ' HistoryHeaters_HeaterDevice_1 to _3 for three heaters.
        Me.MetadataTable.Rows.Remove(deviceRow)
        Return True
    End Function

End Class


''' <summary>
''' Heaters 8/13
''' </summary>
Public Class NewHistoryHeaters_Ver8_13
    Inherits HistoryBaseClass

    ''' <summary>
    ''' Starts at 6 because the controller record carries six heaters; related objects, when given,
    ''' add further column names.
    ''' </summary>
    Dim m_intTotalHeaters As Integer
    Dim m_listObjSecondaryHeatersData As List(Of HeatersHistoryRecordData)


    ''' <summary>
    ''' Inner usage data - used to save data from other tables with the same time as Heaters table
    ''' </summary>
    Private Structure HeatersHistoryRecordData
        Dim GrowthDay As Short
        ''' <summary>
        ''' Initialize must run before use. ReDim(6) gives seven elements, and indices 0 to 5 hold
        ''' heaters 1 to 6.
        ''' </summary>
        Dim HeaterActiveTime() As Short

        Sub Initialize()
            ReDim HeaterActiveTime(6)
        End Sub

        Sub UpdateData(ByVal Heater As HeatersList, ByVal value As Short)
            Me.HeaterActiveTime(Heater) = value
        End Sub

    End Structure


    ''' <summary>
    ''' Result histories columns
    ''' </summary>
    ''' <remarks>
    ''' Heater1-6 - Heating Active Hours
    ''' </remarks>
    Private Enum HeatersList
        Heater1

        Heater2
        Heater3
        Heater4
        Heater5
        Heater6
    End Enum

    Sub New()
        ' Shares command ID 70 and the Heaters table name with NewHistoryHeaters, but reads a
        ' different record layout.
        Me.m_intTableCommandID = 70
        select_last_row = True
        ' The 14 bytes are a 2-byte growth day followed by six 2-byte heater times, which CopyData
        ' reads in that order.
        struct_size = 14

        m_intTotalHeaters = 6
        m_intRecordSize = Me.struct_size
        m_strTableName = "Heaters"
        m_strListDBTableColumnsNames.Add("Heater1")
        m_listObjSecondaryHeatersData = New List(Of HeatersHistoryRecordData)
    End Sub

    Private Sub SetRowData()
        For n As Integer = 0 To 5
            m_objHistoryRecord.UpdateData(n, m_objHistoryRecord.HeaterActiveTime(n))
        Next
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
        ' Byte offset of the record in the controller buffer; for example, growth day 5 × 14 = 70.
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))
        ' Only Heater1 to Heater6 are filled from the queued record.
        For n As Integer = 0 To 5
            m_objTableRecordToAdd.Item("Heater" & (n + 1).ToString) = Utilities.FromNumToTime(m_objQueueRecord.HeaterActiveTime(n))
        Next
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If _RelatedObjects IsNot Nothing Then
            m_intTotalHeaters += _RelatedObjects.Count
        End If
        Dim indx = 2
        For n As Integer = 1 To m_intTotalHeaters - 1
            m_strListDBTableColumnsNames.Add("Heater" & indx)
            indx += 1
        Next
        ' Fixed at 299 records for every table version, which is 299 × 14 = 4186 bytes.
        m_intControllersHistoryBufferSizeInBytes = 299 * m_intRecordSize
        CreateHistoryDBTable()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim indx As Integer = 1
        For n As Integer = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New HeatersHistoryRecordData
            m_objHistoryRecord.Initialize()
            ' Unlike NewHistoryHeaters, the growth day is read from the record itself rather than
            ' derived from the PC index.
            Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.GrowthDay, data_direction, indx, IsBigEndian)
            For ind As Byte = 0 To 5
                ' Reads six consecutive Shorts into indices 0 to 5, that is, heaters 1 to 6.
                Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.HeaterActiveTime(ind), data_direction, indx, IsBigEndian)
            Next

            Call SetRowData()
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Return AddHistoryDevicesRowsToMDT(m_intTotalHeaters, "HistoryHeaters_HeaterDevice")
    End Function

    ''' <summary>
    ''' Performs the same template expansion as NewHistoryHeaters, here producing rows for heaters 1
    ''' to m_intTotalHeaters.
    ''' </summary>
    Protected Function AddHistoryDevicesRowsToMDT(ByVal numberOfDevices As Integer, ByVal historyDeviceName As String) As Boolean
        Dim deviceRow As Object = Me.MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", historyDeviceName)).FirstOrDefault
        Dim colIndex As Integer = CInt(deviceRow("FromCol"))
        Dim rowIndex As Object = Me.MetadataTable.Rows.IndexOf(deviceRow)
        Dim deviceName As Object = deviceRow("FieldName").ToString.Split("_"c)(0)
        Dim insertedCount As Integer = 0
        For n As Integer = 1 To numberOfDevices
            Try
                Dim fieldName As Object = historyDeviceName
                Dim newCol, newRow As Object
                newCol = Utilities.increase(colIndex)
                newRow = Me.MetadataTable.NewRow
                newRow.ItemArray = deviceRow.ItemArray.Clone
                newRow("FieldName") = String.Format("{0}{1}{2}", fieldName, "_", n)
                newRow("HeaderText") = "Heater " & n
                newRow("MobileHeaderText") = "Heater " & n
                newRow("FromCol") = newCol
                newRow("ToCol") = newCol
                Me.MetadataTable.Rows.InsertAt(newRow, rowIndex + 1 + Utilities.increase(insertedCount))
            Catch ex As Exception
                Utilities.WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
                Return False
            End Try
        Next
        Me.MetadataTable.Rows.Remove(deviceRow)
        Return True
    End Function

End Class


''' <summary>
''' Command ID 71 follows the Heaters table's 70, and the class name matches a reference string
''' passed to CreateObjectReference in NewHistoryHeaters.
''' </summary>
Public Class HistoryHeater2
    Inherits HistoryHeatersBaseClass
    Public Sub New()
        m_intTableCommandID = 71
    End Sub

End Class

''' <summary>
''' Command ID 72, matching the HistoryHeater3 reference string used by NewHistoryHeaters.
''' </summary>
Public Class HistoryHeater3
    Inherits HistoryHeatersBaseClass
    Public Sub New()
        m_intTableCommandID = 72
    End Sub
End Class
