' Decodes the controller's active-alarm table into a list of alarm records and shows them in a
' six-column grid. Setting TableSize fixes how many record slots CopyDataForReceive walks, using
' the record size that InitializeTable measures, so InitializeTable has to run before TableSize is
' set. Empty slots are dropped while decoding, so the list can be shorter than MaxActiveAlarms.
' The grid rows, IsSirenOnExist and the default Alarm property all read that one list.
Imports SolnoLio
Imports DalnoMex

Public Class ActiveAlarm
    Inherits cPlatinumProTable

#Region "Structures"

    ''' <summary>
    ''' One alarm slot as decoded from the controller. A Code of 0 marks an empty slot, and such a
    ''' slot is never stored in the list.
    ''' </summary>
    Public Structure ActiveAlarm_Struct
        Dim Code As UInt16
        Dim State As AlarmState
        Dim Day As Int16
        Dim Time As UInt16

        Public Function IsAlarmActive() As Boolean
            Return State = AlarmState.ACTIVE
        End Function
    End Structure

#End Region

#Region "Variables"
    ''' <summary>
    ''' Number of slots read on each receive. It stays 0 until TableSize is set with a known record
    ''' size, and while it is 0 CopyDataForReceive stores nothing.
    ''' </summary>
    Private m_intMaxActiveAlarmsParameter As Integer
    Private m_objActiveAlarm As ActiveAlarm_Struct
    Private m_listStructActiveAlarm As New List(Of ActiveAlarm_Struct)
#End Region

    Public Sub New()
        m_intTableCommandID = 7

        _ShowColumnsHeader = False

        enable_send_to = True

        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(value As Integer)
            m_intTotalTableDataSize = value

            If (m_boolReadTableSizeFromController And m_intRecordSize > 0) Then
                ' Integer division drops any partial record, for example 64 bytes of 8-byte
                ' records gives 8 alarms and 68 bytes also 8. It is derived only after
                ' InitializeTable has set m_intRecordSize.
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
    ''' Returns the live list itself, so a caller that changes it also changes the rows and the
    ''' IsSirenOnExist result.
    ''' </summary>
    Public ReadOnly Property ListStructActiveAlarm() As List(Of ActiveAlarm_Struct)
        Get
            Return m_listStructActiveAlarm
        End Get
    End Property

    ''' <summary>
    ''' The index goes through CInt, so a value beyond the Integer range throws OverflowException,
    ''' and a value past the end of the list throws from List.
    ''' </summary>
    Default Public ReadOnly Property Alarm(index As Long) As ActiveAlarm_Struct
        Get
            Return m_listStructActiveAlarm(CInt(index))
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_objActiveAlarm = New ActiveAlarm_Struct

        ' TableSize divides by this size, so TableSize must be set after this call for
        ' MaxActiveAlarms to be derived.
        m_intRecordSize = Utilities.sizeof(m_objActiveAlarm)

        SetRowsAndColsNum()

        m_listStructActiveAlarm.Clear()
    End Sub
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 6
        ' The row count equals the number of stored alarms, so an empty list gives 0 rows.
        m_intTableTotalRows = 0

        For i As Integer = 0 To m_listStructActiveAlarm.Count - 1
            m_intTableTotalRows += 1
        Next

    End Sub

#Region "Methods"
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' The direction is ignored, because this table is only ever decoded from the controller.
        CopyDataForReceive()
    End Sub

    ''' <summary>
    ''' One record (Code, State, Day, Time) per alarm slot of the table size, from conv_buf(1) on; a
    ''' slot with code 0 holds no alarm.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim index As Integer = 1
        m_listStructActiveAlarm.Clear()
        For i As Integer = 0 To m_intMaxActiveAlarmsParameter - 1
            ' A fresh struct for each slot keeps fields from the previous slot from carrying over.
            ' Because this is a Structure, Add stores a copy, so reusing this field does not
            ' change entries already in the list.
            m_objActiveAlarm = New ActiveAlarm_Struct
            Utilities.ElementConverterA(conv_buf, m_objActiveAlarm.Code, DataDirection.DATA_TO_PC, index)
            Utilities.ElementConverterA(conv_buf, m_objActiveAlarm.State, DataDirection.DATA_TO_PC, index)
            Utilities.ElementConverterA(conv_buf, m_objActiveAlarm.Day, DataDirection.DATA_TO_PC, index)
            Utilities.ElementConverterA(conv_buf, m_objActiveAlarm.Time, DataDirection.DATA_TO_PC, index)
            ' For example, slots with codes 5, 0 and 9 leave two alarms in the list, and they are
            ' shown as rows 1 and 2.
            If m_objActiveAlarm.Code <> 0 Then m_listStructActiveAlarm.Add(m_objActiveAlarm)
        Next
        SetRowsAndColsNum()
    End Sub

#End Region


    ''' <summary>
    ''' Applies the same test as IsAlarmActive to every stored alarm, and gives False when the list
    ''' is empty.
    ''' </summary>
    Public Function IsSirenOnExist() As Boolean

        For i As Integer = 0 To m_listStructActiveAlarm.Count - 1

            If (m_listStructActiveAlarm(i).State = AlarmState.ACTIVE) Then
                Return True
            End If
        Next

        Return False

    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        Try
            With dg_table
                For i As Integer = 0 To m_listStructActiveAlarm.Count - 1
                    m_objActiveAlarm = m_listStructActiveAlarm(i)

                    ' Column 0 is the position in the filtered list, not the slot number on the
                    ' controller.
                    .Item(i, 0) = i + 1
                    ' From MemoryVersion 27 on, GetAlarmMessage gets an extra True argument. Lower
                    ' versions use the one-argument form.
                    If Me.MemoryVersion >= 27 Then
                        .Item(i, 1) = Utilities.GetAlarmMessage(m_objActiveAlarm.Code, True)
                    Else
                        .Item(i, 1) = Utilities.GetAlarmMessage(m_objActiveAlarm.Code)
                    End If

                    .Item(i, 2) = m_objActiveAlarm.Day
                    .Item(i, 3) = Utilities.FromDosTimeFormatToTime(m_objActiveAlarm.Time, Date_Part.Time)
                    .Item(i, 4) = m_objActiveAlarm.State
                    .Item(i, 5) = m_objActiveAlarm.Code
                Next
            End With

            UpdateHelpArray(dg_table)

        Catch ex As Exception
            ' Errors are logged and not rethrown. Rows filled before the failure stay in the grid,
            ' and UpdateHelpArray is skipped.
            Utilities.WriteErrorToFile("ActiveAlarm", "ConvertDataFromStructureToDataTable", 0, 0, ex.ToString)
        End Try
    End Sub

End Class
