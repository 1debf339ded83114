' Turns the controller's event-history records into grid rows that show a message key in place of
' a raw source code. AddReceivedRecordToDB moves one queued record at a time into the base class's
' DataTable. ConvertDataFromStructureToDataTable then works on a copy of that table. It derives
' each row's Message from MessageSource according to the memory version, and drops the internal
' RecordIndex and MessageSource columns before handing the rows to the grid.
Imports System.Data
Imports DalnoMex

Public Class HistoryEventsVer30
    Inherits HistoryAlarms

    ''' <summary>
    ''' indexes of events that should be displayed
    ''' </summary>
    ''' <remarks></remarks>
    Private m_listOfEvents As New List(Of UInt16)

    Public Sub New()
        MyBase.New()
        ' Command ID 332 selects this table on the controller, and the name is applied to the
        ' DataTable so it matches m_strTableName.
        m_intTableCommandID = 332
        m_strTableName = "Table Of Events"
        m_dtObjTableDB.TableName = m_strTableName
    End Sub

    ''' <summary>
    ''' Initialize table
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <param name="RelatedObjects"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The base initialization may already have created a property table, so that one is
        ' disposed before the event-specific one replaces it.
        Utilities.DisposeObject(m_objPropertyTable)
        m_objPropertyTable = MyBase.CreateObjectReference("EventHistoryPropertyTable", False, True)
        ' Event rows carry no active flag, so the column inherited from the alarm table is dropped
        ' if it is present.
        If m_dtObjTableDB.Columns.Contains("IsActive") Then m_dtObjTableDB.Columns.Remove("IsActive")
    End Sub

 
    Protected Overrides Sub AddReceivedRecordToDB()
        ' An empty queue is a no-op, so a call per expected record is harmless when fewer arrived.
        If m_objRecordsQueue.Count = 0 Then Exit Sub
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        If Not m_objQueueRecord Is Nothing Then
            m_objTableRecordToAdd = m_dtObjTableDB.NewRow
            m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
            m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
            ' The index is tracked in m_intListAddedIndexes alongside the row so that records
            ' already added can be recognised later.
            m_intListAddedIndexes.Add(Val(m_objQueueRecord.RecordIndex))
            ' The controller stores time in DOS format, which is converted here to a full date and
            ' time.
            m_objTableRecordToAdd("Time") = Utilities.FromDosTimeFormatToTime(CLng(m_objQueueRecord.Time), Date_Part.DateAndTime)
            m_objTableRecordToAdd("MessageSource") = m_objQueueRecord.Source
            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
            Utilities.DisposeObject(m_objQueueRecord)
            Utilities.DisposeObject(m_objTableRecordToAdd)
        End If
    End Sub
    ''' <summary>
    ''' Convert rom structure a table that can be insert to datagrid
    ''' </summary>
    ''' <param name="dg_table">datagrid table</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim dt As DataTable = m_dtObjTableDB.Copy
        dt.Columns.Remove("RecordIndex")
        ' From memory version 24 on, the low byte of MessageSource is the event code. For codes 75
        ' to 79 the high byte picks the message; for example &H024C has low byte 76 and high byte
        ' 2, giving "EvebtsLoadTableMessage2".
        If MyBase.MemoryVersion >= 24 Then
            For Each row As DataRow In dt.Rows
                Dim msg_source As UInt16 = (row("MessageSource") >> 0) And &HFF
                If msg_source >= 75 AndAlso msg_source <= 79 Then
                    row("Message") = "EvebtsLoadTableMessage" & Trim(CStr(((row("MessageSource") >> 8) And 255)))
                Else
                    ' Str puts a leading space before a non-negative number, and Trim removes it
                    ' so the key has no gap.
                    row("Message") = "PP_H_EventNew" & Trim(Str(row("MessageSource")))
                End If
            Next
        Else
            For Each row As DataRow In dt.Rows
                row("Message") = "PP_H_Event" & Trim(Str(row("MessageSource")))
            Next
        End If
      
        ' MessageSource is removed only after every Message has been built from it.
        dt.Columns.Remove("MessageSource")
        dg_table.CopyOverRows(dt)
        m_intTableTotalColumns = dt.Columns.Count
    End Sub


End Class
