' Maps an agitator program record, a mode byte plus two dosing on/off time pairs, between a byte
' buffer and a two-column, five-row grid. InitializeTable must run first, because until it
' allocates the two dosing arrays, CopyData and both grid methods would index arrays that are
' Nothing. ConvertDataFromStructureToDataTable fills the grid and help_array, CheckValidation
' screens each edited cell against help_array, and UpdateStruct writes the grid back before a
' transmit.
#Region " Options "
Option Explicit On
Option Infer Off
#End Region

Imports DalnoMex
Imports SolnoLio

Public Class ProgAgitator : Inherits cIrrigationTable
''' <summary>
''' Number of dosing on/off pairs. It sizes both arrays and bounds the CopyData loop, while the grid
''' methods address indexes 0 and 1 directly.
''' </summary>
Private Const TotalDosing As Integer = 2
#Region " Structures "

  Private Structure ProgSelectorData
    Dim Mode As Byte
    Dim Dosing_On() As Integer 'seconds
    Dim Dosing_Off() As Integer 'seconds
    Public Sub New(ByVal Qty As Byte)
      ' ReDim takes an upper bound, so Qty - 1 gives Qty elements; with Qty 2 the indexes are 0
      ' and 1.
      ReDim Me.Dosing_On(Qty - 1)
      ReDim Me.Dosing_Off(Qty - 1)
    End Sub
  End Structure
#End Region

  Private m_objStructData As ProgSelectorData

  Public Sub New()
    MyBase.New()
    m_intTableCommandID = 29
  End Sub

#Region " Protected "

  Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    m_objStructData = New ProgSelectorData(TotalDosing)
    struct_size = Utilities.SizeOf(m_objStructData)
    m_intRecordSize = struct_size
  End Sub

  Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    Dim intLoopIndex As Integer
    Dim BYTES_NUM As Integer

    BYTES_NUM = 1

    ' The call order fixes the field order in conv_buf: Mode, then On(0), Off(0), On(1), Off(1).
    ' data_direction decides whether each field is read from the buffer or written into it.
    Utilities.ElementConverter(Me.conv_buf, m_objStructData.Mode, data_direction, BYTES_NUM, Me.IsBigEndian)

    For intLoopIndex = 0 To TotalDosing - 1
      Utilities.ElementConverter(Me.conv_buf, m_objStructData.Dosing_On(intLoopIndex), data_direction, BYTES_NUM, Me.IsBigEndian)
      Utilities.ElementConverter(Me.conv_buf, m_objStructData.Dosing_Off(intLoopIndex), data_direction, BYTES_NUM, Me.IsBigEndian)
    Next

  End Sub

  Public Overrides Sub SetRowsAndColsNum()
    m_intTableTotalColumns = 2
    m_intTableTotalRows = 5
  End Sub

  ''' <summary>
  ''' The value goes in column 1. Rows 0 and 1 hold the first dosing's on and off times, rows 2 and
  ''' 3 the second's, and row 4 the mode; for example Dosing_Off(1) lands in row 3.
  ''' </summary>
  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
    Try
      With dg_table
        .AddData(Utilities.FromSecondsToMMSS(m_objStructData.Dosing_On(0)), 0, 1)
        .AddData(Utilities.FromSecondsToMMSS(m_objStructData.Dosing_Off(0)), 1, 1)
        .AddData(Utilities.FromSecondsToMMSS(m_objStructData.Dosing_On(1)), 2, 1)
        .AddData(Utilities.FromSecondsToMMSS(m_objStructData.Dosing_Off(1)), 3, 1)
        .AddData(m_objStructData.Mode, 4, 1)

        ' Copies the grid into help_array so CheckValidation can restore a cell's last accepted
        ' value.
        Call UpdateHelpArray(dg_table)
      End With
    Catch ex As Exception
      Utilities.WriteErrorToFile("Agitator", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
    End Try

  End Sub

  Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    Try
      ' On an exception, fields assigned before the failing cell keep their new values and later
      ' fields keep their old ones. The error is logged and the transmit is aborted.
      m_objStructData.Dosing_On(0) = CInt(Utilities.FromTimeMMSSToNum(dg_table(0, 1)))
      m_objStructData.Dosing_Off(0) = CInt(Utilities.FromTimeMMSSToNum(dg_table(1, 1)))
      m_objStructData.Dosing_On(1) = CInt(Utilities.FromTimeMMSSToNum(dg_table(2, 1)))
      m_objStructData.Dosing_Off(1) = CInt(Utilities.FromTimeMMSSToNum(dg_table(3, 1)))
      m_objStructData.Mode = CByte(dg_table(4, 1))

    Catch ex As Exception
      Utilities.WriteErrorToFile("Dosing Pump", "UpdateStruct", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
      AbortTransmit = True
    End Try

  End Sub

  ''' <summary>
  ''' Returns the result reset to TableDataBeforeChange, with at most the edited cell changed. A
  ''' default-validation failure leaves it untouched, an empty or rejected value puts back
  ''' help_array's value, and an accepted value goes into both the result and help_array.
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

    ' Rows 0 to 3 hold minutes and seconds as text; only the mode row must be a number.
    If Not Utilities.CheckMinus(value) Or (row_num = 4 And Not IsNumeric(value)) Then
      m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
      Return m_objCheckValidationResult
    End If

    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

    help_array(row_num, col_num) = value

    Return m_objCheckValidationResult
  End Function

#End Region

End Class
