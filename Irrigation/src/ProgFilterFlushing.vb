' Carries the filter flushing settings, three pressure-related values and five durations in
' seconds, between a byte buffer, read-only text properties and an eight-row grid. InitializeTable
' sizes the record and sets the total data size to one record, so it must run before CopyData.
' CopyData follows the structure's field order, but the grid uses a different row order.
' ConvertDataFromStructureToDataTable fills the rows through the formatting properties,
' UpdateStruct parses the same rows back, and CheckValidation screens each edit against
' help_array.
Imports DalnoMex
Imports SolnoLio

Public Class ProgFilterFlushing : Inherits cIrrigationTable

#Region " Properties "

  ''' <summary>
  ''' Fields are declared in the same order that CopyData reads and writes them.
  ''' </summary>
  Private Structure ProgFilterFlushingData
    Dim Delta_Pressure As Byte ' 1-10
    Dim Delta_P_Reiter As Byte ' 2-10
    Dim Delta_P_Value As Single ' fiter valve operation when dp = 1bar/0.1 psi
    Dim Main_Filter_Delay As UInteger ' seconds
    Dim Delay_Delta_P As UInteger 'seconds
    Dim Time_Between_Flushing As UInteger 'seconds
    Dim Flushing_Duration As UInteger 'seconds
    Dim Delay_Between_Filters As UInteger 'seconds
  End Structure

  Private m_objStructData As ProgFilterFlushingData

#Region " Dynamic Properties "

  ''' <summary>
  ''' Of the durations, only Time_Between_Flushing is formatted as hours and minutes; the others use
  ''' minutes and seconds. A stored UInteger.MaxValue is shown as 00:00 rather than as a formatted
  ''' time.
  ''' </summary>
  Public ReadOnly Property Time_Between_Flushing As String
    Get
      If (m_objStructData.Time_Between_Flushing = ULong.MaxValue) Or
          (m_objStructData.Time_Between_Flushing = UInteger.MaxValue) Then
        Return "00:00"
      Else
        Return Utilities.FromSecondsToHH99MM59(CSng(m_objStructData.Time_Between_Flushing))
      End If
    End Get
  End Property

  Public ReadOnly Property Flushing_Duration As String
    Get
      If (m_objStructData.Flushing_Duration = ULong.MaxValue) Or
       (m_objStructData.Flushing_Duration = UInteger.MaxValue) Then
        Return "00:00"
      Else
        Return Utilities.FromSecondsToMM99SS59(CSng(m_objStructData.Flushing_Duration))
      End If
    End Get
  End Property

  Public ReadOnly Property Delay_Between_Filters As String
    Get
      If (m_objStructData.Delay_Between_Filters = ULong.MaxValue) Or
      (m_objStructData.Delay_Between_Filters = UInteger.MaxValue) Then
        Return "00:00"
      Else
        Return Utilities.FromSecondsToMM99SS59(CSng(m_objStructData.Delay_Between_Filters))
      End If
    End Get
  End Property

  Public ReadOnly Property Delta_Pressure As String
    Get
      Return CStr(m_objStructData.Delta_Pressure)
    End Get
  End Property

  ''' <summary>
  ''' The value is kept in transmit form. PressureToView converts it for display and is the
  ''' counterpart of PressureToTransmit in UpdateStruct.
  ''' </summary>
  Public ReadOnly Property Delta_P_Value As String
    Get
      Return CStr(PressureToView(m_objStructData.Delta_P_Value))
    End Get
  End Property

  Public ReadOnly Property Delay_Delta_P As String
    Get
      If (m_objStructData.Delay_Delta_P = ULong.MaxValue) Or
       (m_objStructData.Delay_Delta_P = UInteger.MaxValue) Then
        Return "00:00"
      Else
        Return Utilities.FromSecondsToMM99SS59(CSng(m_objStructData.Delay_Delta_P))
      End If
    End Get
  End Property

  ''' <summary>
  ''' The Byte field becomes text through the property's String return type.
  ''' </summary>
  Public ReadOnly Property Delta_P_Reiter As String
    Get
      Return m_objStructData.Delta_P_Reiter
    End Get
  End Property

  Public ReadOnly Property Main_Filter_Delay As String
    Get
      If (m_objStructData.Main_Filter_Delay = ULong.MaxValue) Or
          (m_objStructData.Main_Filter_Delay = UInteger.MaxValue) Then
        Return "00:00"
      Else
        Return Utilities.FromSecondsToMM99SS59(CSng(m_objStructData.Main_Filter_Delay))
      End If
    End Get
  End Property

#End Region

#End Region

  ''' <summary>
  ''' Sets command ID 25, which also tags every error this class logs, and marks the table as
  ''' VERSION_1.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    m_intTableCommandID = 25
    Me.m_enumTableVersion = TableVersion.VERSION_1
  End Sub

#Region " Protected "


  Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    m_objStructData = New ProgFilterFlushingData

    struct_size = Utilities.SizeOf(m_objStructData)

    m_intRecordSize = struct_size
    ' The table holds exactly one record, so its total data size equals the record size.
    m_intTotalTableDataSize = CInt(m_intRecordSize)

  End Sub

  ''' <summary>
  ''' The call order sets the buffer layout: Delta_Pressure, Delta_P_Reiter, Delta_P_Value, then the
  ''' five UInteger durations from Main_Filter_Delay to Delay_Between_Filters. Reordering these
  ''' lines changes the record layout.
  ''' </summary>
  Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    Dim BYTES_NUM As Integer

    BYTES_NUM = 1

    Utilities.ElementConverter(Me.conv_buf, m_objStructData.Delta_Pressure, data_direction, BYTES_NUM, Me.IsBigEndian)
    Utilities.ElementConverter(Me.conv_buf, m_objStructData.Delta_P_Reiter, data_direction, BYTES_NUM, Me.IsBigEndian)
    Utilities.ElementConverter(Me.conv_buf, m_objStructData.Delta_P_Value, data_direction, BYTES_NUM, Me.IsBigEndian)
    Utilities.ElementConverter(Me.conv_buf, m_objStructData.Main_Filter_Delay, data_direction, BYTES_NUM, Me.IsBigEndian)
    Utilities.ElementConverter(Me.conv_buf, m_objStructData.Delay_Delta_P, data_direction, BYTES_NUM, Me.IsBigEndian)
    Utilities.ElementConverter(Me.conv_buf, m_objStructData.Time_Between_Flushing, data_direction, BYTES_NUM, Me.IsBigEndian)
    Utilities.ElementConverter(Me.conv_buf, m_objStructData.Flushing_Duration, data_direction, BYTES_NUM, Me.IsBigEndian)
    Utilities.ElementConverter(Me.conv_buf, m_objStructData.Delay_Between_Filters, data_direction, BYTES_NUM, Me.IsBigEndian)

  End Sub

  Public Overrides Sub SetRowsAndColsNum()
    m_intTableTotalColumns = 2
    m_intTableTotalRows = 8
  End Sub

  ''' <summary>
  ''' Row map, value in column 1: 0 Time_Between_Flushing, 1 Flushing_Duration, 2
  ''' Delay_Between_Filters, 3 Delta_Pressure, 4 Delta_P_Value, 5 Delay_Delta_P, 6 Delta_P_Reiter, 7
  ''' Main_Filter_Delay. UpdateStruct and CheckValidation rely on the same map.
  ''' </summary>
  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
    Try
      With dg_table
        .AddData(Time_Between_Flushing, 0, 1)
        .AddData(Flushing_Duration, 1, 1)
        .AddData(Delay_Between_Filters, 2, 1)
        .AddData(Delta_Pressure, 3, 1)
        .AddData(Delta_P_Value, 4, 1)
        .AddData(Delay_Delta_P, 5, 1)
        .AddData(Delta_P_Reiter, 6, 1)
        .AddData(Main_Filter_Delay, 7, 1)

        Call UpdateHelpArray(dg_table)
      End With
    Catch ex As Exception
      Utilities.WriteErrorToFile("Agitator", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
    End Try

  End Sub

  Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    Try
      ' CUInt throws on a negative or oversized result. The exception is logged, fields already
      ' assigned keep their new values, the rest keep their old ones, and the transmit is aborted.
      m_objStructData.Time_Between_Flushing = CUInt(Utilities.FromHH99MM59ToSeconds(CStr(dg_table(0, 1))))
      m_objStructData.Flushing_Duration = CUInt(Utilities.FromTimeToNum(CStr(dg_table(1, 1))))
      m_objStructData.Delay_Between_Filters = CUInt(Utilities.FromTimeToNum(CStr(dg_table(2, 1))))

      ' CByte throws for values outside 0 to 255, and the catch handles that like any other parse
      ' failure.
      m_objStructData.Delta_Pressure = CByte(dg_table(3, 1))
      ' The displayed pressure is converted back to its transmit form before it is stored,
      ' reversing PressureToView.
      m_objStructData.Delta_P_Value = PressureToTransmit(CSng(dg_table(4, 1)))

      m_objStructData.Delay_Delta_P = CUInt(Utilities.FromTimeToNum(CStr(dg_table(5, 1))))
      m_objStructData.Delta_P_Reiter = CByte(dg_table(6, 1))
      m_objStructData.Main_Filter_Delay = CUInt(Utilities.FromTimeToNum(CStr(dg_table(7, 1))))

    Catch ex As Exception
      Utilities.WriteErrorToFile("Dosing Pump", "UpdateStruct", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
      AbortTransmit = True
    End Try

  End Sub

  ''' <summary>
  ''' After a default-validation failure, the result returns as reset to TableDataBeforeChange. An
  ''' empty or rejected value restores help_array's entry for the cell. An accepted value is stored
  ''' in both the result and help_array, so the next rejection restores it.
  ''' </summary>
  Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
    Dim check_validation As CheckValidErrorCodes
    Dim numeric_value, check_minus As Object

    numeric_value = 0
    check_minus = 0

    m_objCheckValidationResult.Reset(TableDataBeforeChange)

    check_validation = MyBase.CheckDefaultValidation(value)
    Select Case check_validation
      Case CheckValidErrorCodes.NO_VALIDATION_ERRORS
      Case Else
        Return m_objCheckValidationResult
    End Select

    If value.ToString = "" Then
      m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
      Return m_objCheckValidationResult
    End If

    ' Rows 3, 4 and 6 hold numbers; the other rows hold times as text.
    If Not Utilities.CheckMinus(value) Or ((row_num = 3 Or row_num = 4 Or row_num = 6) And Not IsNumeric(value)) Then
      m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
      Return m_objCheckValidationResult
    End If

    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

    help_array(row_num, col_num) = value

    Return m_objCheckValidationResult
  End Function

#End Region

End Class
