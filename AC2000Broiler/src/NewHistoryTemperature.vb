' Turns queued temperature history records into table rows. The constructor registers the table
' under the "Temperature" name with the htTemp command ID. Each call to AddReceivedRecordToDB
' takes one record from the queue, which must not be empty, and appends one row holding its growth
' day, its record index and three scaled values.
Option Explicit On

Imports DalnoMex.Utilities
Public Class NewHistoryTemperature
    Inherits SensorHistory
    '---
    Public Sub New()
        MyBase.New("Temperature")
        '--------------------
        m_intTableCommandID = Rectypes.htTemp
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Protected Overrides Sub AddReceivedRecordToDB()
#Enable Warning IDE1006 ' Naming Styles
        '------------
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        '-----
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        '----
        Dim strErrorText As String = ""
        '========== PATCH:
        If m_objQueueRecord.MinimumValue = 10000 Then
            ' A minimum of exactly 10000 flags the whole record, so all three value columns then
            ' get this text instead of numbers.
            strErrorText = LANG_KEY_NA
        End If
        '------------
        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
        ' RecordIndex is the day times the record size. The same value is also added to
        ' m_intListAddedIndexes.
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))
        '------------
        m_objTableRecordToAdd.Item("AverageValue") = IIf(strErrorText <> "", strErrorText, FormatNumber(TempToView(m_objQueueRecord.AverageValue / 100, False), 1))
        m_objTableRecordToAdd.Item("MinimumValue") = IIf(strErrorText <> "", strErrorText, FormatNumber(TempToView(m_objQueueRecord.MinimumValue / 100, False), 1))
        m_objTableRecordToAdd.Item("MaximumValue") = IIf(strErrorText <> "", strErrorText, FormatNumber(TempToView(m_objQueueRecord.MaximumValue / 100, False), 1))
        '--------------------
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        '----
        DisposeObject(m_objTableRecordToAdd)
        '----
    End Sub
End Class
