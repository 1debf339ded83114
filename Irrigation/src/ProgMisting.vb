' Keeps a table of 40 misting programs and moves it between a binary buffer, an editable grid and
' cell validation. InitializeTable sizes the record from the structure. CopyData reads or writes
' the buffer in one fixed field order. ConvertDataFromStructureToDataTable fills the grid, and
' UpdateStruct parses the edited cells back. help_array is refreshed after the grid is filled, and
' CheckValidation uses it both as the fallback value for rejected input and as storage for
' accepted input.
Imports DalnoMex
Imports SolnoLio


Public Class ProgMisting
    Inherits cIrriProTable

    ''' <summary>
    ''' Number of program rows. It sizes the structure arrays and the grid row count, while the
    ''' loops hard-code 39 as their last index, so the two must change together.
    ''' </summary>
    Const QTY_SPRAY_PRG As Integer = 40


    Private Structure ProgMistingData
        ' One Struct
        Public sprinklers_installed As Byte

        ' 40 structs
        Public sprinkler_N() As Byte
        Public from_time() As UInt32
        Public to_time() As UInt32
        Public on_time() As UInt32
        Public off_time() As UInt32

        ''' <summary>
        ''' An upper bound of Qty - 1 gives each array Qty elements, so 40 gives indexes 0 to 39.
        ''' </summary>
        Public Sub New(Qty As Byte)
            ReDim sprinkler_N(Qty - 1)
            ReDim from_time(Qty - 1)
            ReDim to_time(Qty - 1)
            ReDim on_time(Qty - 1)
            ReDim off_time(Qty - 1)

        End Sub
    End Structure


    ''' <summary>
    ''' The arrays are allocated here, so CopyData and UpdateStruct can index them without any
    ''' earlier call.
    ''' </summary>
    Dim m_structMisting = New ProgMistingData(QTY_SPRAY_PRG)


    ''' <summary>
    ''' Grid column indexes. CheckValidation requires numeric input only in columns below
    ''' START_VALUE_COL, because the time columns hold formatted text.
    ''' </summary>
    Const ROW_NUM_COL As Byte = 0
    Const NUM_COL As Byte = 1
    Const START_VALUE_COL As Byte = 2
    Const END_VALUE_COL As Byte = 3
    Const ON_COL As Byte = 4
    Const OFF_COL As Byte = 5

    Dim m_objStruct(QTY_SPRAY_PRG, 6) As Byte


    Sub New()

        ' This ID is also passed to the error log when conversion fails.
        m_intTableCommandID = 28
        m_enumTableVersion = 1

    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The whole table is a single record, so the total data size equals the size of that one
        ' record.
        struct_size = Utilities.sizeof(m_structMisting)
        m_intRecordSize = struct_size

        m_intTotalTableDataSize = CInt(m_intRecordSize)

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        Dim bytUnitNum, bytVersion, i As Integer

        bytUnitNum = 1
        bytVersion = 0

        '' byte variables
        ' Both directions run these calls in the same order, so this order is the buffer
        ' layout. Moving or adding a call shifts every later field.
        Utilities.ElementConverter(conv_buf, m_structMisting.sprinklers_installed, data_direction, bytUnitNum, IsBigEndian)

        ' The last index 39 matches QTY_SPRAY_PRG, so all 40 programs are read or written.
        For i = 0 To 39

            ' BYTES
            Utilities.ElementConverter(conv_buf, m_structMisting.sprinkler_N(i), data_direction, bytUnitNum, IsBigEndian)

            ' UINT32
            Utilities.ElementConverter(conv_buf, m_structMisting.from_time(i), data_direction, bytUnitNum, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structMisting.to_time(i), data_direction, bytUnitNum, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structMisting.on_time(i), data_direction, bytUnitNum, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structMisting.off_time(i), data_direction, bytUnitNum, IsBigEndian)
        Next

    End Sub


    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try

            Return True

        Catch ex As Exception
            ' Nothing here can throw, so PrepareMDT always returns True.
            Utilities.WriteErrorToFile("Selector", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 6
        m_intTableTotalRows = QTY_SPRAY_PRG

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        Try

            Dim i, j As Integer

            i = 0

            ' The row number column is one-based, so row 0 shows 1 and row 39 shows 40. The start
            ' and end times are seconds shown as hours and minutes.
            While i <= 39
                j = i
                dg_table.AddData(j + 1, j, ROW_NUM_COL)   'Number (ROW_NUM)
                dg_table.AddData(m_structMisting.sprinkler_N(j), j, NUM_COL)  'Number
                dg_table.AddData(Utilities.FromSecondsToHHMM(m_structMisting.from_time(j)), j, START_VALUE_COL)
                dg_table.AddData(Utilities.FromSecondsToHHMM(m_structMisting.to_time(j)), j, END_VALUE_COL)
                dg_table.AddData(Utilities.FromSecondsToHH99MM59SS(m_structMisting.on_time(j)), j, ON_COL)
                dg_table.AddData(Utilities.FromSecondsToHH99MM59SS(m_structMisting.off_time(j)), j, OFF_COL)
                i += 1

            End While


            ' Runs after the grid is filled, so the values CheckValidation restores match what the
            ' grid shows.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            ' The error is logged and not rethrown, so the grid may be left partly filled.
            Utilities.WriteErrorToFile("Selector", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
        End Try


    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Dim i As Integer

            i = 0

            While i <= 39
                ' The cell value is converted implicitly to Byte. The text times in the other
                ' columns are parsed back into seconds.
                m_structMisting.sprinkler_N(i) = dg_table(i, NUM_COL)         'Number
                m_structMisting.from_time(i) = Utilities.FromTimeHHMMToNum(dg_table(i, START_VALUE_COL))
                m_structMisting.to_time(i) = Utilities.FromTimeHHMMToNum(dg_table(i, END_VALUE_COL))
                m_structMisting.on_time(i) = Utilities.FromTimeHHMMSS_ToNumNew(dg_table(i, ON_COL))
                m_structMisting.off_time(i) = Utilities.FromTimeHHMMSS_ToNumNew(dg_table(i, OFF_COL))

                i += 1

            End While

        Catch ex As Exception
            ' Errors are logged and not rethrown, so rows before the failing one may already be
            ' updated; the transmit is aborted.
            Utilities.WriteErrorToFile("Selector", "UpdateStruct", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
            AbortTransmit = True
        End Try

    End Sub

    ''' <summary>
    ''' Resets the result, then runs the default check. An empty value restores the previous cell
    ''' from help_array. So does a value that fails CheckMinus, or a non-numeric value in the row
    ''' number or sprinkler column. For example, "abc" in NUM_COL is reverted, while the same text
    ''' in ON_COL passes. Any other value is accepted and also stored in help_array.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim i, j As Object

        i = 0
        j = 0


        m_objCheckValidationResult.Reset(TableDataBeforeChange)


        If CheckDefaultValidation(value) <> 0 Then
            Return m_objCheckValidationResult
        End If

        If value.ToString = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        'Check if it is numeric; the time columns hold their times as text
        If Not Utilities.CheckMinus(value) Or (col_num < START_VALUE_COL And Not IsNumeric(value)) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        help_array(row_num, col_num) = value


        Return m_objCheckValidationResult
    End Function


    ''' <summary>
    ''' Every column defaults to a range of 0 to 0 with no message. Only NUM_COL gets a maximum,
    ''' which equals sprinklers_installed, so 12 installed allows 0 to 12.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = "0"
        m_objNumricMinMaxValue.MinValue = "0"
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case NUM_COL
                m_objNumricMinMaxValue.MinValue = "0"
                m_objNumricMinMaxValue.MaxValue = CStr(m_structMisting.sprinklers_installed)
        End Select

        Return m_objNumricMinMaxValue
    End Function
End Class
