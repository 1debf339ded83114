' Decodes blocks of alarm history records from a byte buffer, queues them, stores them as rows of
' an Alarms table, and builds a reduced copy of that table for a data grid. CopyData fills the
' queue, and AddReceivedRecordToDB drains it one record per call.
' ConvertDataFromStructureToDataTable then fills Message from each row's Code and drops the
' internal columns. A second class only sets the command ID and table name of an irrigation log
' property table.
Imports System.Data
Imports DalnoMex
Imports SolnoLio

Public Class HistoryAlarms
  Inherits cIrrigationHistoryTable
  Private m_objAlarmLanguage As MyCol

  Public Overrides Property PCTableIndex As Long
    Get
      Return Me.m_intCurrentPCIndex
    End Get
    Set(ByVal value As Long)
      Me.m_intCurrentPCIndex = value
    End Set
  End Property

  ''' <summary>
  ''' CopyData reads these fields from the buffer in exactly this order, and the constructor takes
  ''' the record size from this structure.
  ''' </summary>
  Private Structure AlarmsHistoryData
    Dim Valve_Num As Byte
    Dim State As Byte
    Dim Day As Byte
    Dim Month As Byte
    Dim RecordIndex As UInt16
    Dim Code As UInt32
    Dim Time As UInt16
  End Structure

  Sub New()
    Me._ShowColumnsHeader = True
    Me.m_objHistoryRecord = New AlarmsHistoryData
    Me.struct_size = Utilities.sizeof(Me.m_objHistoryRecord)

    m_strTableName = "Alarms"

    Me.m_strListDBTableColumnsNames.Clear()
    ' Message stays empty in stored rows and is filled only when the display copy is built.
    Me.m_strListDBTableColumnsNames.AddRange({"RecordIndex", "Message", "Valve_Num", "Date", "Time", "IsActive", "Code", "Day"})
    Me.CreateHistoryDBTable()

    Me.select_last_row = True
    Me.m_intRecordSize = Me.struct_size
    Me.m_intTableCommandID = 96
    DisposeObject(Me.m_objHistoryRecord)
  End Sub

  Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    DisposeObject(Me.m_objPropertyTable)
    ' Replaces whatever property table the base initialization left in the field.
    Me.m_objPropertyTable = MyBase.CreateObjectReference("AlarmHistoryPropertyTable", False, True)
  End Sub

  Public Overrides Sub LoadAlarmsFile(ByVal SelectedLanguage As Lang, ByVal FullFileName As String)
    Try
      Me.m_objAlarmLanguage = New MyCol(SelectedLanguage)
      ' The collection created on the line above is overwritten by the loaded one; on any
      ' exception the error is logged and the field is disposed.
      Me.m_objAlarmLanguage = Load_International_Msg(SelectedLanguage, FullFileName)
    Catch ex As Exception
      WriteErrorToFile("", "LoadAlarmsFile", 0, 0, ex.ToString)
      DisposeObject(Me.m_objAlarmLanguage)
    End Try
  End Sub

#Region " Copy Data "
  Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
    ' conv_buf holds the block from index 1 on, as the message assembly fills it.
    Dim i As Integer = 1
    ' i is shared by every converter call and never reset inside the loop, so each record
    ' continues from where the previous one ended; its final value becomes m_intHistoryIndex.
    For indx As Integer = 0 To Me.m_intNofRecordsInBlock - 1
      Me.m_objHistoryRecord = New AlarmsHistoryData
      ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.Valve_Num, data_direction, i)
      ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.State, data_direction, i)
      ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.Day, data_direction, i)
      ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.Month, data_direction, i)
      ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, i)
      ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.Code, data_direction, i)
      ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.Time, data_direction, i)

      ' After the loop this holds the RecordIndex of the last record in the block.
      Me.m_intCurrentPCIndex = Me.m_objHistoryRecord.RecordIndex

      Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)
      DisposeObject(Me.m_objHistoryRecord)
    Next
    Me.m_intHistoryIndex = i
  End Sub
#End Region

  Protected Overrides Sub AddReceivedRecordToDB()
    ' Only one record is moved per call, so a caller must call repeatedly to empty the queue.
    If Me.m_objRecordsQueue.Count = 0 Then Exit Sub

    Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue
    If Me.m_objQueueRecord Is Nothing Then Exit Sub

    Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow
    Me.m_objTableRecordToAdd.Item("RecordIndex") = Me.m_objQueueRecord.RecordIndex
    Me.m_objTableRecordToAdd.Item("Day") = Me.m_objQueueRecord.Day
    Me.m_intListAddedIndexes.Add(Val(Me.m_objQueueRecord.RecordIndex))

    Me.m_objTableRecordToAdd.Item("Valve_Num") = Me.m_objQueueRecord.Valve_Num
    ' For Day 5 and Month 3 this stores "5/" followed by MonthName(3), the culture's name for
    ' March.
    Me.m_objTableRecordToAdd.Item("Date") = Me.m_objQueueRecord.Day & "/" & MonthName(Me.m_objQueueRecord.Month)
    ' Time is treated as a count of seconds.
    Me.m_objTableRecordToAdd.Item("Time") = Utilities.FromSecondsToHHMM(Me.m_objQueueRecord.Time)

    Me.m_objTableRecordToAdd.Item("Code") = Me.m_objQueueRecord.Code
    ' The State byte reaches Enum.Parse as its numeric text, so a value with no named member still
    ' parses instead of failing.
    Dim state As AlarmState = CShort([Enum].Parse(GetType(AlarmState), Me.m_objQueueRecord.State))
    ' Only the Start and GarverelHasCommandedHim states mark a row active; every other state
    ' stores 0.
    If state = AlarmState.Start OrElse state = AlarmState.GarverelHasCommandedHim Then
      Me.m_objTableRecordToAdd.Item("IsActive") = 1
    Else
      Me.m_objTableRecordToAdd.Item("IsActive") = 0
    End If

    Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)
    DisposeObject(Me.m_objQueueRecord)
    DisposeObject(Me.m_objTableRecordToAdd)
  End Sub

#Region " History Data Table "
  Private MemoryFlag As Boolean

  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)
    ' Working on a copy keeps the stored table's columns intact.
    Dim added_data_table As DataTable = Me.m_dtObjTableDB.Copy
    added_data_table.Columns.Remove("Day")

    For Each table_row As DataRow In added_data_table.Rows
      table_row.Item("Message") = GetAlarmMessage(table_row.Item("Code"), False)
    Next
    ' These columns are dropped only after Message is built, because the loop above reads Code.
    added_data_table.Columns.Remove("Valve_Num")
    added_data_table.Columns.Remove("Code")

    ' Of the eight stored columns, five remain for display.
    Me.m_intTableTotalColumns = added_data_table.Columns.Count

    dg_table.CopyOverRows(added_data_table)
  End Sub

  Public Overrides Sub SetRowsAndColsNum()
    ' Counts the full stored table, so the column count here differs from the one set during
    ' conversion.
    Me.m_intTableTotalRows = Me.m_dtObjTableDB.Rows.Count
    Me.m_intTableTotalColumns = Me.m_dtObjTableDB.Columns.Count
  End Sub
#End Region

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' The base class is disposed before the alarm language collection.
    MyBase.Dispose(disposing)
    DisposeObject(Me.m_objAlarmLanguage)
  End Sub

End Class
Public Class IrrigationLogHistoryPropertyTable
  Inherits HistoryPropertyBaseTable

  Sub New()
    Me.m_intTableCommandID = 193
    Me.m_strTableName = "IrrigationLogTableProperty"
  End Sub

End Class
