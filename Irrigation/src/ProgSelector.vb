' Holds a byte matrix with one value per program and selector, and moves it between conv_buf and a
' grid whose first column numbers the programs. InitializeTable sets the record size to 70 bytes,
' which matches the 70 element transfers CopyData makes. The grid methods shift columns by one to
' make room for the number column. CheckValidation accepts only values that pass both CheckMinus
' and IsNumeric.
#Region " Options "
Option Explicit On
Option Infer Off
#End Region

Imports DalnoMex
Imports SolnoLio

Public Class ProgSelector : Inherits cIrrigationTable

#Region " Fields "

  ''' <summary>
  ''' Indexed as (program, selector); CopyData and the grid methods walk programs 0 to 9 and
  ''' selectors 0 to 6.
  ''' </summary>
  Private m_objStruct(PROGRAM - 1, MAX_SELECTOR) As Byte

  Private Const PROGRAM As Integer = 10
  Private Const MAX_SELECTOR As Integer = 7

#End Region

  Public Sub New()
    MyBase.New()
    m_intTableCommandID = 30
  End Sub

#Region " Protected "

  Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    ' One byte per cell: 10 programs times 7 selectors gives 70.
    struct_size = PROGRAM * MAX_SELECTOR

    m_intRecordSize = struct_size

  End Sub

#End Region

  Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    Dim r As Integer
    Dim c As Integer
    Dim BYTES_NUM As Integer

    BYTES_NUM = 1

    For r = 0 To PROGRAM - 1
      For c = 0 To MAX_SELECTOR - 1
        ' Row-major order: all selectors of program 0 come first, then those of program 1, so the
        ' ninth element transferred is m_objStruct(1, 1).
        Utilities.ElementConverter(Me.conv_buf, m_objStruct(r, c), data_direction, BYTES_NUM, Me.IsBigEndian)
      Next
    Next

  End Sub

  ''' <summary>
  ''' Does no preparation and returns True.
  ''' </summary>
  Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean

    Try

      Return True

    Catch ex As Exception
      Utilities.WriteErrorToFile("Selector", "PrepareMDT", 0, 0, ex.Message)
      Return False
    End Try

  End Function

  Public Overrides Sub SetRowsAndColsNum()
    m_intTableTotalColumns = MAX_SELECTOR + 1
    m_intTableTotalRows = PROGRAM
  End Sub

  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
    Dim r As Integer
    Dim c As Integer

    Try
      For r = 0 To m_intTableTotalRows - 1
        ' Column 0 shows the program number counted from one, so row 0 shows 1 and row 9 shows 10.
        dg_table.AddData(r + 1, r, 0)
      Next

      For r = 0 To m_intTableTotalRows - 1
        For c = 1 To m_intTableTotalColumns - 1
          ' Grid column c maps to selector c - 1, so grid cell (2, 3) shows m_objStruct(2, 2).
          dg_table.AddData(m_objStruct(r, c - 1), r, c)
        Next
      Next

      Call UpdateHelpArray(dg_table)

    Catch ex As Exception
      Utilities.WriteErrorToFile("Selector", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
    End Try

  End Sub

  Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    Dim r As Integer
    Dim c As Integer

    Try

      For r = 0 To m_intTableTotalRows - 1
        For c = 1 To m_intTableTotalColumns - 1
          ' CByte throws for non-numeric text or values above 255. The catch logs the error and
          ' aborts the transmit, and cells already copied keep their new values.
          m_objStruct(r, c - 1) = CByte(dg_table(r, c))
        Next
      Next

    Catch ex As Exception
      Utilities.WriteErrorToFile("Selector", "UpdateStruct", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
      AbortTransmit = True
    End Try


  End Sub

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

    ' Every cell must be a number, so any value failing CheckMinus or IsNumeric puts back the last
    ' accepted value from help_array.
    If Not Utilities.CheckMinus(value) Or (Not IsNumeric(value)) Then
      m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
      Return m_objCheckValidationResult
    End If

    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

    help_array(row_num, col_num) = value

    Return m_objCheckValidationResult
  End Function

End Class
