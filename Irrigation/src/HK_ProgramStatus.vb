' Moves the status of one irrigation program between a byte buffer and a display grid as a single
' fixed-layout record. CopyData copies the fields of m_structProgramStatus to or from conv_buf in
' the direction it is given. InitializeTable sizes the table to exactly one such record. The
' read-only properties turn the raw fields into display strings, and
' ConvertDataFromStructureToDataTable writes those strings down column 1 of the grid. The fifteen
' small subclasses share all of this and differ only in the command ID each sets in its
' constructor.
Imports SolnoLio
Imports DalnoMex

Public Class HK_ProgramStatusBase
    Inherits cIrrigationTable
    ''' <summary>
    ''' The field order here is matched by the order of calls in CopyData; dependence and pause_flag
    ''' travel through the buffer but have no display property.
    ''' </summary>
    Structure structProgramStatus
        Dim progNum As Byte
        Dim dependence As Byte
        Dim pause_flag As Byte
        Dim status As Byte
        Dim time_min As Int32 'minutes
        Dim time_max As Int32 'minutes
        Dim rad_sum_measure As Short
        Dim rad_sum_limit As Short
        Dim start_time_given As Short
        Dim start_time_set As Short
        Dim start_rad_sum As Short
        Dim start_max_time As Short
        Dim total_cycles As Short
        Dim last_start As Single
        Dim elapsed_time As Single
        Dim next_start As Single
    End Structure


    ''' <summary>
    ''' Holds the one record this table carries; CopyData fills or reads it, and every property
    ''' formats from it.
    ''' </summary>
    Public m_structProgramStatus As New structProgramStatus
    ''' <summary>
    ''' Used as the row count in SetRowsAndColsNum.
    ''' </summary>
    Protected Const QTY_PROG As Byte = 14

#Region "Properties"

    ''' <summary>
    ''' The Byte is converted implicitly to its decimal text, so 3 becomes "3".
    ''' </summary>
    Public ReadOnly Property Program_Num() As String
        Get
            Program_Num = m_structProgramStatus.progNum
        End Get
    End Property

    Public ReadOnly Property Status() As String
        Get
            ' Codes 0 to 5 map to language keys rather than final text; any other code, such as 6,
            ' goes to FormatNa_ByVal with &HFF as its second argument.
            Select Case m_structProgramStatus.status
                Case 0
                    Status = "LangKey_Off"
                Case 1
                    Status = "LangKey_Irrigation"
                Case 2
                    Status = "LangKey_End"
                Case 3
                    Status = "LangKey_Wait"
                Case 4
                    Status = "LangKey_Condition"
                Case 5
                    Status = "LangKey_Pause"
                Case Else
                    Status = FormatNa_ByVal(m_structProgramStatus.status, &HFF)
            End Select
        End Get
    End Property

    Public ReadOnly Property Time_Min() As String
        Get
            ' Values of -1 or less skip time conversion and go to FormatNa_ByVal with -1; zero and
            ' above are formatted as hours and minutes by FromSecondsToHHMM.
            If m_structProgramStatus.time_min <= -1 Then
                Time_Min = FormatNa_ByVal(m_structProgramStatus.time_min, -1)
            Else
                Time_Min = Utilities.FromSecondsToHHMM(m_structProgramStatus.time_min)
            End If
        End Get
    End Property

    Public ReadOnly Property Time_Max() As String
        Get
            ' Same split at -1 as Time_Min.
            If m_structProgramStatus.time_max <= -1 Then
                Time_Max = FormatNa_ByVal(m_structProgramStatus.time_max, -1)
            Else
                Time_Max = Utilities.FromSecondsToHHMM(m_structProgramStatus.time_max)
            End If
        End Get
    End Property

    Public ReadOnly Property Rad_Sum_Measure() As String
        Get
            ' The Short goes straight to FormatNa_ByVal with -1 as its second argument; the
            ' counters and start values below use the same call with no conversion.
            Rad_Sum_Measure = FormatNa_ByVal(m_structProgramStatus.rad_sum_measure, -1)
        End Get
    End Property

    Public ReadOnly Property Rad_Sum_Limit() As String
        Get
            Rad_Sum_Limit = FormatNa_ByVal(m_structProgramStatus.rad_sum_limit, -1)
        End Get
    End Property

    Public ReadOnly Property Start_Time_Given() As String
        Get
            Start_Time_Given = FormatNa_ByVal(m_structProgramStatus.start_time_given, -1)
        End Get
    End Property

    Public ReadOnly Property Start_Time_Set() As String
        Get
            Start_Time_Set = FormatNa_ByVal(m_structProgramStatus.start_time_set, -1)
        End Get
    End Property

    Public ReadOnly Property Start_Rad_Sum() As String
        Get
            Start_Rad_Sum = FormatNa_ByVal(m_structProgramStatus.start_rad_sum, -1)
        End Get
    End Property

    Public ReadOnly Property Start_Max_Time() As String
        Get
            Start_Max_Time = FormatNa_ByVal(m_structProgramStatus.start_max_time, -1)
        End Get
    End Property

    Public ReadOnly Property Total_Cycles() As String
        Get
            Total_Cycles = FormatNa_ByVal(m_structProgramStatus.total_cycles, -1)
        End Get
    End Property

    Public ReadOnly Property Last_Start() As String
        Get
            ' Because the field is a Single, a value such as -0.5 is above -1 and so goes to
            ' FromSecondsToHHMMSS; only -1 or less reaches FormatNa_ByVal.
            If m_structProgramStatus.last_start <= -1 Then
                Last_Start = FormatNa_ByVal(m_structProgramStatus.last_start, -1)
            Else
                Last_Start = Utilities.FromSecondsToHHMMSS(m_structProgramStatus.last_start)
            End If
        End Get
    End Property


    Public ReadOnly Property Elapsed_Time() As String
        Get
            ' Formatted with seconds, like Last_Start, using the same -1 cut-off.
            If m_structProgramStatus.elapsed_time <= -1 Then
                Elapsed_Time = FormatNa_ByVal(m_structProgramStatus.elapsed_time, -1)
            Else
                Elapsed_Time = Utilities.FromSecondsToHHMMSS(m_structProgramStatus.elapsed_time)
            End If
        End Get
    End Property

    Public ReadOnly Property Next_Start() As String
        Get
            ' Shown without seconds, unlike Last_Start and Elapsed_Time.
            If m_structProgramStatus.next_start <= -1 Then
                Next_Start = FormatNa_ByVal(m_structProgramStatus.next_start, -1)
            Else
                Next_Start = Utilities.FromSecondsToHHMM(m_structProgramStatus.next_start)
            End If
        End Get
    End Property

#End Region

    Public Sub New()
        ' Runs before any InitializeTable call; the subclasses keep this version and only add
        ' their command ID.
        m_enumTableVersion = TableVersion.MVC311
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        ' Base setup runs first, then the sizes are set from the structure; record size and total
        ' table size are both struct_size, so the table holds exactly one record.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        struct_size = Utilities.sizeof(m_structProgramStatus)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' buf_index starts at 1 and is shared by every call, so the call order below fixes each
        ' field's position in conv_buf; reordering, inserting or removing a call moves every later
        ' field. The same sequence serves both directions chosen by data_direction.
        Dim buf_index = 1

        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.progNum, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.dependence, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.pause_flag, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.status, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.time_min, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.time_max, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.rad_sum_measure, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.rad_sum_limit, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.start_time_given, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.start_time_set, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.start_rad_sum, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.start_max_time, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.total_cycles, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.last_start, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.elapsed_time, data_direction, buf_index)
        Utilities.ElementConverterA(conv_buf, m_structProgramStatus.next_start, data_direction, buf_index)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Values are written only to column 1 by ConvertDataFromStructureToDataTable; the row
        ' count comes from QTY_PROG.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = QTY_PROG
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' Drops the Prog_Number row from the table definition, matching the fact that progNum
            ' is never written to the grid.
            Me.RemoveRowMDTByFieldName("Prog_Number")
            Return True
        Catch ex As Exception
            ' Failure is logged and reported as False rather than thrown to the caller.
            Utilities.WriteErrorToFile("HK_ProgramStatus", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        ' GetIncrementValue advances row_index at each call, so the thirteen values land in
        ' consecutive rows in this order, which must match the row layout the table expects.
        Dim row_index = 0
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Status
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Time_Min
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Time_Max
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Rad_Sum_Measure
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Rad_Sum_Limit
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Start_Time_Given
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Start_Time_Set
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Start_Rad_Sum
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Start_Max_Time
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Total_Cycles
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Last_Start
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Elapsed_Time
        dg_table(Utilities.GetIncrementValue(row_index), 1, -1) = Next_Start
    End Sub


End Class

Public Class HK_ProgramStatus
    Inherits HK_ProgramStatusBase

    ''' <summary>
    ''' Each subclass only sets m_intTableCommandID, running consecutively from 178 here to 192 in
    ''' HK_ProgramStatus15; the base constructor runs first and sets the table version.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 178
    End Sub
End Class

Public Class HK_ProgramStatus2
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 179
    End Sub
End Class
Public Class HK_ProgramStatus3
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 180
    End Sub
End Class
Public Class HK_ProgramStatus4
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 181
    End Sub
End Class
Public Class HK_ProgramStatus5
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 182
    End Sub
End Class
Public Class HK_ProgramStatus6
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 183
    End Sub
End Class
Public Class HK_ProgramStatus7
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 184
    End Sub
End Class
Public Class HK_ProgramStatus8
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 185
    End Sub
End Class
Public Class HK_ProgramStatus9
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 186
    End Sub
End Class
Public Class HK_ProgramStatus10
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 187
    End Sub
End Class
Public Class HK_ProgramStatus11
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 188
    End Sub
End Class
Public Class HK_ProgramStatus12
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 189
    End Sub
End Class
Public Class HK_ProgramStatus13
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 190
    End Sub
End Class
Public Class HK_ProgramStatus14
    Inherits HK_ProgramStatusBase

    Public Sub New()
        m_intTableCommandID = 191
    End Sub
End Class
Public Class HK_ProgramStatus15
    Inherits HK_ProgramStatusBase

    ''' <summary>
    ''' 192 ends the consecutive run of command IDs that began at 178 in HK_ProgramStatus.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 192
    End Sub
End Class
