' Keeps the controller's active-alarm table as a list of alarms. The table size reported by the
' controller is divided by the size of one record to get the number of alarm slots, and this only
' works once InitializeTable has set that record size. CopyData then decodes every slot from
' conv_buf, keeps only the slots whose code is nonzero, and recomputes the row count from the
' list. ConvertDataFromStructureToDataTable writes one grid row per kept alarm, and IsSirenOnExist
' scans the same list.
Imports DalnoMex

Public Class ActiveAlarm
    Inherits SolnoLio.cIrrigationTable

    ' ++++++++++++++++++
    ' Structures
    ' ++++++++++++++++++

    Public Structure ActiveAlarm_Struct
        Public Code As UInt16

        Public State As AlarmState

        Public Day As Int16

        Public Time As UInt16

        Public Function IsAlarmActive() As Boolean
            Return State = AlarmState.alState_On
        End Function
    End Structure

    ' ++++++++++++++++++
    ' Global Variabels
    ' ++++++++++++++++++
    Private m_intMaxActiveAlarmsParameter As Integer

    Private m_objActiveAlarm As ActiveAlarm_Struct
    Private m_listStructActiveAlarm As New List(Of ActiveAlarm_Struct)

    ' ++++++++++++++++++
    ' Properties
    ' ++++++++++++++++++
    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(ByVal Value As Integer)
            m_intTotalTableDataSize = Value
            ' Calculate the max Active Alarms number
            If m_boolReadTableSizeFromController = True And m_intRecordSize > 0 Then
                ' Integer division drops any partial record. For example, a 62-byte block with
                ' 6-byte records gives 10 slots. Before InitializeTable sets m_intRecordSize the
                ' count is left unchanged, because the guard also prevents division by zero.
                m_intMaxActiveAlarmsParameter = m_intTotalTableDataSize \ m_intRecordSize
            End If
        End Set
    End Property

    Public ReadOnly Property MaxActiveAlarms() As Integer
        Get
            Return m_intMaxActiveAlarmsParameter
        End Get
    End Property

    ''' <summary>
    ''' Returns the list field itself, so callers see the alarms kept by the most recent CopyData.
    ''' </summary>
    Public ReadOnly Property ListStructActiveAlarm() As List(Of ActiveAlarm_Struct)
        Get
            Return m_listStructActiveAlarm
        End Get
    End Property

    ''' <summary>
    ''' The index counts kept alarms in list order, not controller slot positions, because zero-code
    ''' slots are never stored.
    ''' </summary>
    Default Public ReadOnly Property Alarm(ByVal index As Long) As ActiveAlarm_Struct
        Get
            Return m_listStructActiveAlarm(index)
        End Get
    End Property

    ' ++++++++++++++++++
    ' Constractor
    ' ++++++++++++++++++
    Public Sub New()
        m_intTableCommandID = E_TABLE_TYPE.ActiveAlarm
        _ShowColumnsHeader = False
        enable_send_to = True
        ' Enables the slot-count calculation in the TableSize setter.
        m_boolReadTableSizeFromController = True
    End Sub

    ' ++++++++++++++++++
    ' Overrides Functions
    ' ++++++++++++++++++
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_objActiveAlarm = New ActiveAlarm_Struct
        ' The record size comes from the structure layout, and the TableSize setter divides by it.
        m_intRecordSize = sizeof(m_objActiveAlarm)
        SetRowsAndColsNum()
        m_listStructActiveAlarm.Clear()
    End Sub

    ''' <summary>
    ''' Fills the alarm list from the block: one record (Code, State, Day, Time) per alarm slot of the
    ''' table size; a slot with code 0 holds no alarm.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' index is passed to every conversion and never reset inside the loop, so the field reads
        ' of each slot follow on from the previous slot.
        Dim index As Integer = 1
        m_listStructActiveAlarm.Clear()
        For i As Integer = 0 To m_intMaxActiveAlarmsParameter - 1
            Dim objAlarm As New ActiveAlarm_Struct
            ElementConverterA(conv_buf, objAlarm.Code, data_direction, index)
            ElementConverterA(conv_buf, objAlarm.State, data_direction, index)
            ElementConverterA(conv_buf, objAlarm.Day, data_direction, index)
            ElementConverterA(conv_buf, objAlarm.Time, data_direction, index)
            ' Zero-code slots are still read in full before being skipped, which keeps the
            ' following slots aligned in the buffer.
            If objAlarm.Code <> 0 Then m_listStructActiveAlarm.Add(objAlarm)
        Next
        SetRowsAndColsNum()
    End Sub

    ' Set the number of Columns and Rows + ColumCaption
    Public Overrides Sub SetRowsAndColsNum()
        ' Six columns match the cells 0 to 5 written by ConvertDataFromStructureToDataTable. The
        ' row count equals the number of kept alarms and is 0 for an empty list.
        m_intTableTotalColumns = 6
        m_intTableTotalRows = 0
        For indx As Integer = 0 To m_listStructActiveAlarm.Count - 1
            m_intTableTotalRows += 1
        Next
    End Sub

    Public Function IsSirenOnExist() As Boolean
        ' Returns on the first alarm whose state is alState_On. An empty list gives False.
        For indx As Integer = 0 To m_listStructActiveAlarm.Count - 1
            If m_listStructActiveAlarm(indx).State = AlarmState.alState_On Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try
            Dim line_index As Integer

            With dg_table
                For line_index = 0 To m_listStructActiveAlarm.Count - 1

                    ' m_objActiveAlarm is reused as scratch here, so after this loop it holds the
                    ' last listed alarm.
                    m_objActiveAlarm = m_listStructActiveAlarm(line_index)

                    ' The columns are a 1-based row number, the alarm message for the code, the
                    ' day, the time converted from DOS format, the raw state, and the raw code.
                    .Item(line_index, 0) = line_index + 1
                    .Item(line_index, 1) = GetAlarmMessage(m_objActiveAlarm.Code, True)
                    .Item(line_index, 2) = m_objActiveAlarm.Day
                    .Item(line_index, 3) = FromDosTimeFormatToTime(m_objActiveAlarm.Time)
                    .Item(line_index, 4) = m_objActiveAlarm.State
                    .Item(line_index, 5) = m_objActiveAlarm.Code
                Next
                ' Lines that set to HelpArray contain data, and for those lines the check box will be displayed
                UpdateHelpArray(dg_table)
            End With
        Catch ex As Exception
        End Try
    End Sub

End Class
