' Keeps a history of variable-heater values per growth day. InitializeTable must run first,
' because it sets the heater count that every other method loops over. CopyData unpacks blocks
' from conv_buf into a queue of records. AddReceivedRecordToDB moves each queued record into
' m_dtObjTableDB, storing every heater value through FromNumToTime. For display,
' RemoveUnusedColumns drops RecordIndex and heater columns that are zero in every row, records
' which columns stayed in m_lstHeatersNotEmpty, and SetCurrentLangStrInMetaData then reads that
' list.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports DalnoMex
Public Class HistoryVariableHeaters
    Inherits cPlatinumProHistoryTable


#Region "Task 2 - Variable heat, EC, PH, Fans, ... and more"


    Private Structure HeatersHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        Public Heaters() As Integer

        Public Sub New(NofHeaters As Integer)
            ' An array declared with an upper bound holds that bound plus one element, so callers
            ' pass TOTAL_HEATERS - 1; for 4 heaters, 3 is passed and the array has indices 0 to 3.
            Heaters = New Integer(NofHeaters) {}
        End Sub
    End Structure

    Private TOTAL_HEATERS As Integer

    Private m_lstHeatersNotEmpty As List(Of Integer)
    Private m_intMaxTableTotalColumns As Integer = 0

    Public Sub New()

        _ShowColumnsHeader = True
        m_strTableName = "Variable Heaters"
        select_last_row = True
        m_intTableCommandID = 328

    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        Dim heater_column_name As String
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        TOTAL_HEATERS = m_objDevicesGroupsManager.MaxDevicesInGroup("VariableHeat", TypeOfIO.InputOutput)
        m_objHistoryRecord = New HeatersHistoryRecordData(TOTAL_HEATERS - 1)
        ' The record size is measured from a record already holding TOTAL_HEATERS values, so it
        ' grows with the heater count.
        struct_size = sizeof(m_objHistoryRecord)
        m_intRecordSize = struct_size

        DisposeObject(m_objHistoryRecord)

        ' Heater columns are named "1" to TOTAL_HEATERS, which matches the CStr(i + 1) keys that
        ' AddReceivedRecordToDB writes; 3 heaters give "1", "2", "3".
        For heater_index = 1 To TOTAL_HEATERS
            heater_column_name = heater_index
            m_strListDBTableColumnsNames.Add(heater_column_name)
        Next
        CreateHistoryDBTable()
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim index As Integer = 1

        ' Each record is read as GrowthDay, RecordIndex, then one value per heater, and index runs
        ' on across records. A new record is built each pass so that queued records never share
        ' one Heaters array.
        For i = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New HeatersHistoryRecordData(TOTAL_HEATERS - 1)

            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, index)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)

            For k = 0 To TOTAL_HEATERS - 1
                ElementConverterA(conv_buf, m_objHistoryRecord.Heaters(k), data_direction, index)
            Next

            ' After the loop this holds the RecordIndex of the block's last record.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)

        Next
        m_intHistoryIndex = index
    End Sub
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        Try
            AddDevicesRowsToMDT(TypeOfIO.InputOutput)
            Return True
        Catch ex As Exception
            WriteErrorToFile("HistoryVariableHeat", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try

    End Function
    Protected Overrides Function AddDevicesRowsToMDT(deviceIOType As DalnoMex.TypeOfIO) As Boolean

        Dim curr_dev_num As DeviceID
        Dim addedAIsRows As Integer
        Dim deviceBaseFN As Object
        Dim inserted_row As DataRow

        ' The first metadata row whose FieldName contains the heater-device text serves as the
        ' template for every per-heater row.
        Dim rows_orig_heat As DataRow() = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "HistoryRecord_Heaters_HeaterDevice"))
        Dim current_col As Integer = rows_orig_heat(0)("FromCol")
        Dim current_cell As Integer = MetadataTable.Rows.IndexOf(rows_orig_heat(0))

        deviceBaseFN = rows_orig_heat(0)("FieldName")
        Call deviceBaseFN.Split("_")(2).Replace("Device", "")

        addedAIsRows = 0

        Try

            ' Inserts m_intTableTotalColumns - 1 clones of the template, each with HeaderText 1,
            ' 2, 3 and so on; with 4 total columns, three rows are added.
            For i = 1 To m_intTableTotalColumns - 1
                Dim fromCol As Short = increase(current_col)

                inserted_row = MetadataTable.NewRow()
                inserted_row.ItemArray = MetadataTable.Rows(current_cell).ItemArray.Clone()

                inserted_row("FieldName") = deviceBaseFN & "_" & curr_dev_num.DeviceNumber + i
                inserted_row("HeaderText") = i
                inserted_row("MobileHeaderText") = i
                inserted_row("FromCol") = fromCol
                inserted_row("ToCol") = fromCol

                MetadataTable.Rows.InsertAt(inserted_row, current_cell + 1 + increase(addedAIsRows))
            Next
            ' The template is removed only after the clones are inserted behind it, so the clones
            ' move up into its place.
            MetadataTable.Rows.RemoveAt(current_cell)
        Catch ex As Exception
            WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try

        Return True
    End Function

    Protected Overrides Sub AddReceivedRecordToDB()
        Dim heater_value
        Dim heater_column_indx As String

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        ' The index is also kept in m_intListAddedIndexes alongside the row.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        For i = 0 To TOTAL_HEATERS - 1
            heater_column_indx = CStr(i + 1)
            ' Values are stored in FromNumToTime form, which is why RemoveUnusedColumns compares
            ' cells against FromNumToTime(0).
            heater_value = FromNumToTime(m_objQueueRecord.Heaters(i))
            m_objTableRecordToAdd(heater_column_indx) = heater_value
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        ' Working on a copy leaves m_dtObjTableDB with all of its heater columns for later calls.
        Dim dt_logTbl_copy As DataTable = m_dtObjTableDB.Copy()
        RemoveUnusedColumns(dt_logTbl_copy)
        dg_table.CopyOverRows(dt_logTbl_copy)
    End Sub
    Public Overrides Sub SetCurrentLangStrInMetaData(ClientLanguage As Lang)

        MyBase.SetCurrentLangStrInMetaData(ClientLanguage)

        Dim alreadySetRecord As Boolean
        Dim counter_dev As Integer = 0

        ' A metadata row with "0" in column 21 or 20 takes the next non-empty heater number, and
        ' the counter advances once per row even when both columns are set. The list comes from
        ' RemoveUnusedColumns, so that method must have run and left at least one entry for each
        ' such row.
        For col = 0 To m_dtMDTTable.Rows.Count - 1
            alreadySetRecord = False

            If m_dtMDTTable(col)(21) = "0" Then
                m_dtMDTTable(col)(21) = m_lstHeatersNotEmpty(counter_dev).ToString
                alreadySetRecord = True
            End If

            If m_dtMDTTable(col)(20) = "0" Then
                m_dtMDTTable(col)(20) = m_lstHeatersNotEmpty(counter_dev).ToString
                alreadySetRecord = True
            End If

            If alreadySetRecord Then counter_dev += 1

        Next
    End Sub

    Private Sub RemoveUnusedColumns(dataTable As DataTable)
        Dim removedColumnCount As Integer = 0
        'Number of visible columns is not constant - must set it every time
        If m_intMaxTableTotalColumns = 0 Then m_intMaxTableTotalColumns = m_intTableTotalColumns

        If dataTable.Columns.Contains("RecordIndex") Then dataTable.Columns.Remove("RecordIndex")
        m_lstHeatersNotEmpty = New List(Of Integer) 'reset for the next time

        ' The loop starts at 1, leaving column 0 untouched. With no rows at all, every column
        ' counts as empty and is removed.
        For i = 1 To dataTable.Columns.Count - 1
            Dim columnIsEmptyFlag As Boolean = True
            For rowIndex As Integer = 0 To dataTable.Rows.Count - 1
                ' Each removal shifts later columns left, so i - removedColumnCount finds the
                ' original column i: if column 2 of 1 to 3 was removed, i = 3 reads position 2.
                ' m_lstHeatersNotEmpty keeps the original number i.
                If dataTable.Rows(rowIndex)(i - removedColumnCount).ToString <> FromNumToTime(0).ToString Then
                    columnIsEmptyFlag = False
                    Exit For
                End If
            Next
            If columnIsEmptyFlag Then 'No data in column
                dataTable.Columns.RemoveAt(i - removedColumnCount)
                removedColumnCount += 1
            Else
                m_lstHeatersNotEmpty.Add(i)
            End If
        Next

        ' For example, a maximum of 5 columns with 2 removed leaves 3.
        m_intTableTotalColumns = m_intMaxTableTotalColumns - removedColumnCount

    End Sub

#End Region


End Class
