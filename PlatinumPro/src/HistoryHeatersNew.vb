' Receives heater history blocks from the controller, keeps them as rows of a local history table,
' and prepares that table and its column metadata for display. InitializeTable takes the heater
' count from the "Heat" output group, fixes the record size and creates Heater_1 to Heater_n
' columns before the table is built. CopyData decodes a block into a queue of records, which
' AddReceivedRecordToDB empties one row per call. Display works on a copy from which all-zero
' heater columns are dropped; the indexes of the kept columns then feed
' SetCurrentLangStrInMetaData.
Imports DalnoMex

Public Class HistoryHeatersNew
    Inherits cPlatinumProHistoryTable


    Private Structure HeatersHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As UShort
        Dim Heaters() As Integer 'Time in minutes
        Public Sub New(ByVal NofHeaters As Integer)
            ' With ReDim's upper-bound rule, passing TOTAL_HEATERS - 1 yields exactly
            ' TOTAL_HEATERS slots, e.g. 6 heaters give Heaters(0..5).
            ReDim Heaters(NofHeaters)
        End Sub
    End Structure


    Dim TOTAL_HEATERS As Integer
    ''' <summary>
    ''' Refilled by each RemoveUnusedColumns call with the indexes of heater columns holding any
    ''' non-zero value.
    ''' </summary>
    Dim m_lstHeatersNotEmpty As List(Of Integer)
    Private m_intMaxTableTotalColumns As Integer = 0


    Public Sub New()
        _ShowColumnsHeader = True
        m_strTableName = "Heaters"

        select_last_row = True

        m_intTableCommandID = 322
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        TOTAL_HEATERS = m_objDevicesGroupsManager.MaxDevicesInGroup("Heat", TypeOfIO.Output)

        ' This record exists only to measure its size, which becomes the length of one record in a
        ' block.
        m_objHistoryRecord = New HeatersHistoryRecordData(TOTAL_HEATERS - 1)


        Dim size As Integer = sizeof(m_objHistoryRecord)
        struct_size = size
        m_intRecordSize = struct_size
        DisposeObject(m_objHistoryRecord)


        ' These names have to be in the list before CreateHistoryDBTable, and they are the exact
        ' keys AddReceivedRecordToDB fills.
        For i As Integer = 1 To TOTAL_HEATERS
            m_strListDBTableColumnsNames.Add("Heater_" & i)
        Next

        CreateHistoryDBTable()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim i As Integer = 1


        For ii As Integer = 0 To m_intNofRecordsInBlock - 1
            ' Each record is new because its Heaters array is a reference; a reused record would
            ' leave all queued entries pointing at one array.
            m_objHistoryRecord = New HeatersHistoryRecordData(TOTAL_HEATERS - 1)

            ' Reading order is growth day, record index, then heaters 0 to TOTAL_HEATERS - 1, and
            ' must match a record's layout in the block.
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, i)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, i)

            For j As Integer = 0 To TOTAL_HEATERS - 1
                ElementConverterA(conv_buf, m_objHistoryRecord.Heaters(j), data_direction, i)
            Next

            ' Once the loop ends this is the RecordIndex of the block's last record.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next

        m_intHistoryIndex = i
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        Try
            AddDevicesRowsToMDT(TypeOfIO.Output)

            Return True
        Catch ex As Exception
            ' Also reached when no metadata row matches the heater field name, because PHs(0) is
            ' read outside the inner Try.
            WriteErrorToFile("HistoryHeaters", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Protected Overrides Function AddDevicesRowsToMDT(ByVal deviceIOType As TypeOfIO) As Boolean
        Dim heaterDevice As DeviceID

        Dim PHs() As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "HistoryRecord_Heaters_HeaterDevice")) 'find all Devices defined in this part of table
        Dim fromColValue As Integer = PHs(0)("FromCol") 'col number for first new column for all units - this column value = the Unit column #
        Dim rowCount As Integer = MetadataTable.Rows.IndexOf((PHs(0))) 'sets same row for all units
        Dim fieldNameValue = PHs(0)("FieldName") 'the Field name defined for this section
        Dim fName = fieldNameValue.Split("_")(2).Replace("Device", "") ' to add unit number
        Dim position As Integer = 0
        Try
            ' Replaces the template with m_intTableTotalColumns - 1 cloned rows, each spanning the
            ' single column returned by increase(fromColValue); a count of 1 or less leaves no
            ' heater rows at all.
            For i As Integer = 1 To (m_intTableTotalColumns - 1)

                Dim intNewFromColValue As Short = increase(fromColValue)
                Dim newRow As DataRow = MetadataTable.NewRow
                newRow.ItemArray = CType(MetadataTable.Rows(rowCount).ItemArray.Clone(), Object())
                ' Since & binds looser than +, DeviceNumber + i is added first and then appended
                ' to the field name.
                newRow("FieldName") = (fieldNameValue & "_" & heaterDevice.DeviceNumber + i)
                newRow("HeaderText") = String.Format("LangKey_Heater|| {0}", i)
                newRow("MobileHeaderText") = String.Format("LangKey_Heater|| {0}", i)
                newRow("FromCol") = intNewFromColValue
                newRow("ToCol") = intNewFromColValue
                MetadataTable.Rows.InsertAt(newRow, rowCount + 1 + increase(position)) ' add row to metadata-table below the original row
            Next
            ' Inserts all went below rowCount, so the template is still at rowCount and the clones
            ' shift up after it is removed.
            MetadataTable.Rows.RemoveAt(rowCount) 'remove the original row
        Catch ex As Exception
            WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString())
            Return False
        End Try
        Return True
    End Function

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' Column names count from 1, array slots from 0; each value is stored as FromNumToTime
        ' text.
        For i As Integer = 0 To TOTAL_HEATERS - 1
            Dim s As String = String.Format("Heater_{0}", (i + 1).ToString)
            Dim heater_i_OnTime = m_objQueueRecord.Heaters(i)


            Dim TimeTxt As Object = FromNumToTime(heater_i_OnTime)
            m_objTableRecordToAdd(s) = TimeTxt
        Next


        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' The copy keeps m_dtObjTableDB intact; RemoveUnusedColumns also resets
        ' m_lstHeatersNotEmpty and m_intTableTotalColumns.
        Dim dt = m_dtObjTableDB.Copy
        RemoveUnusedColumns(dt)
        dg_table.CopyOverRows(dt)

    End Sub

    Public Overrides Sub SetCurrentLangStrInMetaData(ByVal ClientLanguage As Lang)
        MyBase.SetCurrentLangStrInMetaData(ClientLanguage)

        ' A row with "0" in column 21 or 20 takes the next kept index, and count moves on once per
        ' changed row, even if both cells changed. E.g. list {2, 4}: first row "2", second "4".
        ' There must be at least as many entries as such rows.
        Dim count As Integer = 0
        Dim HasChanges As Boolean
        For i As Integer = 0 To m_dtMDTTable.Rows.Count - 1
            HasChanges = False
            If m_dtMDTTable(i)(21) = "0" Then
                m_dtMDTTable(i)(21) = m_lstHeatersNotEmpty(count).ToString

                HasChanges = True
            End If

            If m_dtMDTTable(i)(20) = "0" Then
                m_dtMDTTable(i)(20) = m_lstHeatersNotEmpty(count).ToString

                HasChanges = True
            End If
            count = If(HasChanges, count + 1, count)
        Next
    End Sub

    Private Sub RemoveUnusedColumns(ByVal dataTable As DataTable)
        Dim indexRemovedCount As Integer = 0
        ' If the m_intMaxTableTotalColumns is not assigned yet
        '----------------------------------------------------
        If m_intMaxTableTotalColumns = 0 Then
            ' Saving the full count once lets each later call compute the result from the same
            ' base.
            m_intMaxTableTotalColumns = m_intTableTotalColumns
        End If
        '----------------------------------------------------


        If dataTable.Columns.Contains("RecordIndex") Then dataTable.Columns.Remove("RecordIndex")
        m_lstHeatersNotEmpty = New List(Of Integer)
        ' i runs over original positions because the bound is set once; i - indexRemovedCount is
        ' the column's current slot. E.g. c0, H1, H2 with H1 all zero: H1 removed, H2 found at 1
        ' and kept as 2.
        For i As Integer = 1 To dataTable.Columns.Count - 1
            Dim columnIsEmty As Boolean = True
            For j As Integer = 0 To dataTable.Rows.Count - 1
                If dataTable.Rows(j)(i - indexRemovedCount).ToString() <> FromNumToTime(0).ToString() Then
                    columnIsEmty = False
                    Exit For
                End If
            Next

            If columnIsEmty Then
                dataTable.Columns.RemoveAt(i - indexRemovedCount)
                indexRemovedCount += 1
            Else
                m_lstHeatersNotEmpty.Add(i)
            End If
        Next

        ' E.g. 5 columns at the first call and 2 found empty gives 3.
        m_intTableTotalColumns = m_intMaxTableTotalColumns - indexRemovedCount
    End Sub


End Class
