' Turns blocks of sensor history records received from the controller into rows of a history
' DataTable. InitializeTable picks the record layout from the memory version, sets the record size
' and builds the table with minimum, average and maximum columns. CopyData walks conv_buf record
' by record and queues each decoded record. AddReceivedRecordToDB takes queued records one at a
' time in arrival order and adds each as a row, so CopyData must run before the matching
' AddReceivedRecordToDB calls. A minimum of 10000 marks a record whose values are shown as not
' available.
Imports System.Collections.Generic
Imports SolnoLio
Imports DalnoMex
Imports ControllerConfiguration


'כאשר עובדים עם טבלת היסטוריה שלא נתמכת בבקר יש ליצור קובץ זה ולכללו בעת הצורך
'בקובץ זה מופיעות הפונקציות שרשאים ללמום אל הבקר בלבד
'אותן פונקציות נקראות פאסיביות

Public Class SensorHistory
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Record layout for memory versions below VER20: five 2-byte fields, 10 bytes per record.
    ''' </summary>
    Private structure SensorHistoryRecordData_Ver1
        Dim GrowthDay As Short
        Dim RecordIndex As UShort
        Dim AverageValue As Short
        Dim MinimumValue As Short
        Dim MaximumValue As Short
    End Structure

    ''' <summary>
    ''' Record layout for VER20 and later: the five older fields plus a spare Short and an Integer,
    ''' 16 bytes of field data per record.
    ''' </summary>
    Private structure SensorHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As UShort
        Dim AverageValue As Short
        Dim MinimumValue As Short
        Dim MaximumValue As Short
        Dim DummyValue As Short
        Dim TimeAndDat As Integer
    End Structure

    ''' <summary>
    ''' Only the name and display flags are set here; the DataTable itself is built later by
    ''' InitializeTable.
    ''' </summary>
    Sub New(ByVal TableName As String)
        _ShowColumnsHeader = True
        m_strTableName = TableName
        select_last_row = True
    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        If Me.MemoryVersion < Memory_Version.VER20 Then
            m_objHistoryRecord = New SensorHistoryRecordData_Ver1
            struct_size = 10
        Else
            m_objHistoryRecord = New SensorHistoryRecordData
            ' The size of the newer layout is measured from the structure rather than written as a
            ' fixed number.
            struct_size = Utilities.sizeof(m_objHistoryRecord)
        End If


        ' The column names must be added before CreateHistoryDBTable so that the created table
        ' contains them.
        m_strListDBTableColumnsNames.AddRange(New String() {"MinimumValue", "AverageValue", "MaximumValue"})

        Me.CreateHistoryDBTable()

        Me.m_intRecordSize = struct_size

        ' The record was needed only to work out the size; CopyData creates a fresh record for
        ' each entry.
        Utilities.DisposeObject(m_objHistoryRecord)

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim k As Int32 = 1
        For i As Integer = 0 To m_intNofRecordsInBlock - 1

            If Me.MemoryVersion < Memory_Version.VER20 Then
                m_objHistoryRecord = New SensorHistoryRecordData_Ver1
            Else
                m_objHistoryRecord = New SensorHistoryRecordData
            End If

            m_objHistoryRecord = New SensorHistoryRecordData

            ' The conversion calls follow the field order of the record in the buffer, and k is
            ' handed to each call as the buffer position.
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, k)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, k)

            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.AverageValue, data_direction, k)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.MinimumValue, data_direction, k)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.MaximumValue, data_direction, k)

            ' The spare value and the time field exist only in the VER20 layout, so older records
            ' cover 10 bytes and newer ones 16.
            If Me.MemoryVersion >= Memory_Version.VER20 Then
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.DummyValue, data_direction, k)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.TimeAndDat, data_direction, k)
            End If

            ' After the loop this holds the RecordIndex of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)

            Utilities.DisposeObject(m_objHistoryRecord)

        Next
        ' Keeps the value of k that is left after the whole block has been handled.
        m_intHistoryIndex = k

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        Dim na_text As String = ""

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        ' Records come out in the order CopyData queued them, and calling this on an empty queue
        ' throws InvalidOperationException.
        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        ' A minimum of 10000 is treated as the no-data marker, and all three value columns then
        ' get the NA text instead of numbers. For example, min 10000, average 250 and max 300 give
        ' NA, NA, NA, while GrowthDay and RecordIndex are still stored.
        If m_objQueueRecord.MinimumValue = 10000 Then
            na_text = Utilities.LANG_KEY_NA
        End If

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' Records the index of every row added, read back from the row as a number.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        m_objTableRecordToAdd("MinimumValue") = IIf(na_text <> "", na_text, m_objQueueRecord.MinimumValue)
        m_objTableRecordToAdd("AverageValue") = IIf(na_text <> "", na_text, m_objQueueRecord.AverageValue)
        m_objTableRecordToAdd("MaximumValue") = IIf(na_text <> "", na_text, m_objQueueRecord.MaximumValue)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' RecordIndex is stored but not counted as a displayed column, so a table of 5 columns
        ' that includes it reports 4.
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        If m_dtObjTableDB.Columns.Contains("RecordIndex") Then
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1
        Else
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
        End If
    End Sub

End Class
