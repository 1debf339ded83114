' Holds one filter flushing status record and turns its codes into display text. CopyData moves
' the ten fields through ElementConverterA in sequence. The read-only properties map status codes
' to language keys, show "- - -" for marker values, and format times and pressure. PrepareMDT
' removes the Main_Filter_Delay row when no main filter is installed, and
' ConvertDataFromStructureToDataTable skips that value under the same test, so the two must be
' kept in step.
Imports DalnoMex
Imports SolnoLio
Public Class HK_FilterFlushingStatus
    Inherits cIrrigationTable

    ''' <summary>
    ''' Field order matches the order in which CopyData converts them, so a new field must be added
    ''' in both places at the same position.
    ''' </summary>
    Private Structure structFilterFlushingStatus
        Dim Main_Filter_Quantity As Byte
        Dim Flush_Status As Byte
        Dim Flush_Time_Purpose As Byte
        Dim Delta As Byte
        Dim Flush_Filters As Byte
        Dim Left_Filters As Byte
        Dim Time As Integer
        Dim Time_Delay As Integer
        Dim Main_Filter_Delay As Integer
        Dim Delta_Pressure As Single

    End Structure
    ''' <summary>
    ''' There are no arrays here, so the default structure needs no constructor call.
    ''' </summary>
    Private m_structFilterFlushingStatus As New structFilterFlushingStatus

    Public Sub New()
        m_intTableCommandID = &H3D
        m_enumTableVersion = TableVersion.A
    End Sub
    Public ReadOnly Property Flush_Status_View As String
        Get
            ' Codes 0, 1 and 2 map to language keys. Any other code is returned as its number in
            ' text, so 5 becomes "5".
            Select Case m_structFilterFlushingStatus.Flush_Status
                Case 0
                    Return "LangKey_Off"
                Case 1
                    Return "LangKey_On"
                Case 2
                    Return "LangKey_Waiting"
                Case Else
                    Return m_structFilterFlushingStatus.Flush_Status
            End Select
        End Get
    End Property
    Public ReadOnly Property Delta_Pressure As String
        Get
            Return PressureToView(m_structFilterFlushingStatus.Delta_Pressure)
        End Get
    End Property
    Public ReadOnly Property Delta As String
        Get
            ' Only 0 and 1 map to keys, and any other value is shown as its number.
            Select Case m_structFilterFlushingStatus.Delta
                Case 0
                    Return "LangKey_Off"
                Case 1
                    Return "LangKey_On"
                Case Else
                    Return m_structFilterFlushingStatus.Delta
            End Select
        End Get
    End Property
    Public ReadOnly Property Flush_Filters_View As String
        Get
            ' 255 is shown as "- - -" instead of a count.
            If m_structFilterFlushingStatus.Flush_Filters = 255 Then
                Return "- - -"
            Else
                Return m_structFilterFlushingStatus.Flush_Filters
            End If
        End Get
    End Property
    Public ReadOnly Property Filters_Remaining As String
        Get
            Return m_structFilterFlushingStatus.Left_Filters
        End Get
    End Property
    Public ReadOnly Property Time_To_Next_Flush As String
        Get
            ' &HFFFFFFFF is the Integer literal -1 in VB, so a stored -1 shows "- - -". Any other
            ' value is taken as seconds and shown as hours, minutes and seconds.
            If m_structFilterFlushingStatus.Time = &HFFFFFFFF Then
                Return "- - -"
            Else
                Return FromSecondsToHHMMSS(m_structFilterFlushingStatus.Time)
            End If
        End Get
    End Property
    Public ReadOnly Property Time_Delay As String
        Get
            ' Uses the same -1 marker as Time, but the delay is formatted as minutes and seconds
            ' only.
            If m_structFilterFlushingStatus.Time_Delay = &HFFFFFFFF Then
                Return "- - -"
            Else
                Return FromSecondsToMMSS(m_structFilterFlushingStatus.Time_Delay)
            End If
        End Get
    End Property
    Public ReadOnly Property Main_Filter_Delay_View As String
        Get
            ' Uses the same -1 marker, and other values are shown as hours, minutes and seconds.
            If m_structFilterFlushingStatus.Main_Filter_Delay = &HFFFFFFFF Then
                Return "- - -"
            Else
                Return FromSecondsToHHMMSS(m_structFilterFlushingStatus.Main_Filter_Delay)
            End If

        End Get
    End Property
    ''' <summary>
    ''' Returns the same value as Delta_Pressure.
    ''' </summary>
    Public ReadOnly Property Current_Delta_Pressure As String
        Get
            Return PressureToView(m_structFilterFlushingStatus.Delta_Pressure)
        End Get
    End Property
    Public ReadOnly Property MainFilterInstalled() As Boolean
        Get
            ' Any quantity above zero counts as installed, and this decides both whether the
            ' Main_Filter_Delay row is kept and whether its value is written.
            Return (m_structFilterFlushingStatus.Main_Filter_Quantity > 0)
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        struct_size = Utilities.sizeof(m_structFilterFlushingStatus)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The offset starts at 1 and is shared by every call, so the order of the calls fixes
        ' where each field sits in conv_buf.
        Dim conv_offset As Integer = 1

        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Main_Filter_Quantity, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Flush_Status, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Flush_Time_Purpose, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Delta, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Flush_Filters, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Left_Filters, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Time, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Time_Delay, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Main_Filter_Delay, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structFilterFlushingStatus.Delta_Pressure, data_direction, conv_offset)

    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 10
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' The row is removed by field name so that the remaining grid rows line up with the
            ' values ConvertDataFromStructureToDataTable writes.
            If Not MainFilterInstalled Then
                RemoveRowMDTByFieldName("Main_Filter_Delay")
            End If

            Return True
        Catch ex As Exception
            WriteErrorToFile("HK_FilterFlushingStatus", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Values go in column 1 at rows supplied by GetIncrementValue from a start of 1, so the
        ' order of these lines must match the row order of the table definition.
        Dim row_index As Integer = 1

        dg_table(GetIncrementValue(row_index), 1) = Flush_Status_View
        dg_table(GetIncrementValue(row_index), 1) = Time_To_Next_Flush
        dg_table(GetIncrementValue(row_index), 1) = Delta
        dg_table(GetIncrementValue(row_index), 1) = Flush_Filters_View
        dg_table(GetIncrementValue(row_index), 1) = Filters_Remaining
        dg_table(GetIncrementValue(row_index), 1) = Time_Delay
        dg_table(GetIncrementValue(row_index), 1) = Current_Delta_Pressure
        ' Written only when PrepareMDT kept the Main_Filter_Delay row, and since it is written
        ' last, skipping it shifts no other row.
        If MainFilterInstalled Then
            dg_table(GetIncrementValue(row_index), 1) = Main_Filter_Delay_View
        End If

    End Sub
End Class
