Imports DalnoMex


''' <summary>
''' Holds two sets of five pressure-stage differentials, each with a type byte, and moves them
''' between the device buffer and a 20-row grid. The buffer order and the grid order differ, so both
''' mappings must be changed together.
''' </summary>
Public Class Sys_RDT5_RDT1
    Inherits cPlatinumProTable

    ' data structure
    Structure Sys_RDT5_Struct1

        ' the order of the struct elements must match the 
        ' DLL struct order and size
        Public Status As Byte
        Public Type As Byte()
        Public Diff As Single()

        ''' <summary>
        ''' Arrays inside a structure start as Nothing, so this must run before CopyData or any row
        ''' mapping, or indexing fails. ReDim Type(4) gives indices 0 to 4, which is five elements
        ''' and matches NUM_OF_ELEMNTS.
        ''' </summary>
        Public Sub Initialize()
            ReDim Type(4)
            ReDim Diff(4)
        End Sub
    End Structure
    Public m_structSysRdt5_RDT1 As Sys_RDT5_Struct1

    Structure Sys_RDT5_Struct2

        ' the order of the struct elements must match the 
        ' DLL struct order and size
        Public Status As Byte
        Public Type As Byte()
        Public Diff As Single()

        Public Sub Initialize()
            ReDim Type(4)
            ReDim Diff(4)
        End Sub

    End Structure
    Public m_structSysRdt5_RDT2 As Sys_RDT5_Struct2

    Protected m_strListRdt5ComboText As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' Loop count for CopyData only. The arrays are sized separately by ReDim (4), so changing this
    ''' without changing Initialize makes indexing run past the arrays or leaves stages unsent.
    ''' </summary>
    Protected NUM_OF_ELEMNTS As Byte = 5

    Public Sub New()
        MyBase.New()
        ' assign table ID command
        m_intTableCommandID = 125

        ' whether or not show columns headers
        _ShowColumnsHeader = False

        ' define local table name if necessary

        m_strTableName = ""

        ' allocate memory for helper arrays, for easy data conversion
        m_structSysRdt5_RDT1.Initialize()
        m_structSysRdt5_RDT2.Initialize()

    End Sub

    ' override the table initialization function and save needed preferences
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub


    ' copy data from internal structure to array and the other way around
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' create measn to convert the data of each element in the structure
        ' to the byte array used for communication.
        Dim data_size As Integer = 1

        ' Buffer layout for each set: Status first, then Type and Diff interleaved by stage
        ' (Type0, Diff0, Type1, Diff1 ...), not all types followed by all diffs as the field order
        ' suggests. The second set follows directly after the first, so any change here shifts
        ' every later field. Status is never shown in the grid; the value read from the device is
        ' written back unchanged.
        ElementConverterA(conv_buf, m_structSysRdt5_RDT1.Status, data_direction, data_size)
        For i As Integer = 0 To (NUM_OF_ELEMNTS - 1)
            ElementConverterA(conv_buf, m_structSysRdt5_RDT1.Type(i), data_direction, data_size)
            ElementConverterA(conv_buf, m_structSysRdt5_RDT1.Diff(i), data_direction, data_size)
        Next

        ElementConverterA(conv_buf, m_structSysRdt5_RDT2.Status, data_direction, data_size)
        For i As Integer = 0 To (NUM_OF_ELEMNTS - 1)
            ElementConverterA(conv_buf, m_structSysRdt5_RDT2.Type(i), data_direction, data_size)
            ElementConverterA(conv_buf, m_structSysRdt5_RDT2.Diff(i), data_direction, data_size)
        Next

    End Sub


    ' define the number of table columns and rows
    Public Overrides Sub SetRowsAndColsNum()

        ' Set number of columns

        m_intTableTotalColumns = 2

        ' set number of rows

        m_intTableTotalRows = 20

    End Sub


    ' convert the data structure to a data table
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' enter data to data table

        dg_table(0, 1) = DiffToView(m_structSysRdt5_RDT1.Diff(0))
        dg_table(1, 1) = DiffToView(m_structSysRdt5_RDT1.Diff(1))
        dg_table(2, 1) = DiffToView(m_structSysRdt5_RDT1.Diff(2))
        dg_table(3, 1) = DiffToView(m_structSysRdt5_RDT1.Diff(3))
        dg_table(4, 1) = DiffToView(m_structSysRdt5_RDT1.Diff(4))

        ' Types follow the five differentials. Grid rows: 0-4 first-set differentials, 5-9
        ' first-set types, 10-14 second-set differentials, 15-19 second-set types. This must match
        ' the 20 rows in SetRowsAndColsNum and the row indexes in UpdateStruct.
        dg_table(5, 1) = m_structSysRdt5_RDT1.Type(0)
        dg_table(6, 1) = m_structSysRdt5_RDT1.Type(1)
        dg_table(7, 1) = m_structSysRdt5_RDT1.Type(2)
        dg_table(8, 1) = m_structSysRdt5_RDT1.Type(3)
        dg_table(9, 1) = m_structSysRdt5_RDT1.Type(4)

        dg_table(10, 1) = DiffToView(m_structSysRdt5_RDT2.Diff(0))
        dg_table(11, 1) = DiffToView(m_structSysRdt5_RDT2.Diff(1))
        dg_table(12, 1) = DiffToView(m_structSysRdt5_RDT2.Diff(2))
        dg_table(13, 1) = DiffToView(m_structSysRdt5_RDT2.Diff(3))
        dg_table(14, 1) = DiffToView(m_structSysRdt5_RDT2.Diff(4))

        dg_table(15, 1) = m_structSysRdt5_RDT2.Type(0)
        dg_table(16, 1) = m_structSysRdt5_RDT2.Type(1)
        dg_table(17, 1) = m_structSysRdt5_RDT2.Type(2)
        dg_table(18, 1) = m_structSysRdt5_RDT2.Type(3)
        dg_table(19, 1) = m_structSysRdt5_RDT2.Type(4)

        ' Snapshot of the shown values. CheckValidation restores a cell from it when an edit is
        ' rejected, so it must be taken after every row is filled.
        UpdateHelpArray(dg_table)
    End Sub


    ' update structure from the table
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' enter data to data table
        m_structSysRdt5_RDT1.Diff(0) = DiffToTransmit(CSng(dg_table(0, 1)))
        ' The grid holds differentials in view units, and DiffToTransmit reverses DiffToView. CSng
        ' raises an InvalidCastException on a cell that is not numeric.
        m_structSysRdt5_RDT1.Diff(1) = DiffToTransmit(CSng(dg_table(1, 1)))
        m_structSysRdt5_RDT1.Diff(2) = DiffToTransmit(CSng(dg_table(2, 1)))
        m_structSysRdt5_RDT1.Diff(3) = DiffToTransmit(CSng(dg_table(3, 1)))
        m_structSysRdt5_RDT1.Diff(4) = DiffToTransmit(CSng(dg_table(4, 1)))

        ' Grid values are narrowed to Byte implicitly, so a value outside 0 to 255 raises an
        ' overflow.
        m_structSysRdt5_RDT1.Type(0) = dg_table(5, 1)
        m_structSysRdt5_RDT1.Type(1) = dg_table(6, 1)
        m_structSysRdt5_RDT1.Type(2) = dg_table(7, 1)
        m_structSysRdt5_RDT1.Type(3) = dg_table(8, 1)
        m_structSysRdt5_RDT1.Type(4) = dg_table(9, 1)

        m_structSysRdt5_RDT2.Diff(0) = DiffToTransmit(CSng(dg_table(10, 1)))
        m_structSysRdt5_RDT2.Diff(1) = DiffToTransmit(CSng(dg_table(11, 1)))
        m_structSysRdt5_RDT2.Diff(2) = DiffToTransmit(CSng(dg_table(12, 1)))
        m_structSysRdt5_RDT2.Diff(3) = DiffToTransmit(CSng(dg_table(13, 1)))
        m_structSysRdt5_RDT2.Diff(4) = DiffToTransmit(CSng(dg_table(14, 1)))

        m_structSysRdt5_RDT2.Type(0) = dg_table(15, 1)
        m_structSysRdt5_RDT2.Type(1) = dg_table(16, 1)
        m_structSysRdt5_RDT2.Type(2) = dg_table(17, 1)
        m_structSysRdt5_RDT2.Type(3) = dg_table(18, 1)
        m_structSysRdt5_RDT2.Type(4) = dg_table(19, 1)


    End Sub

    ' define number values limits if required.
    ' return values are min and max values that the value in the specified position may have
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer,
                                             ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        ' No per-cell limits are set here; the differential range is enforced in CheckValidation.
        Return m_objNumricMinMaxValue
    End Function


    ' check for any value validations issues
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer,
                                              ByVal TableDataBeforeChange As DataTable) As CheckValidationResult


        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim value_struct_min_max As NumricMinMaxValueObject = New NumricMinMaxValueObject
        ' verify that the value pass the Generic validations test
        ' it is recommended to allow generic check first
        '
        ' example for generic limitations:
        '   value is empty, value isn't convertible to the field value type etc.

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        ' When the generic check fails, the cell reverts to the help_array value and ErrorCode
        ' stays 0.
        If CheckDefaultValidation(value) <> 0 Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If


        ' verify that the value pass the user specific validations test, 

        Dim field_val As String = CStr(TableDataBeforeChange.Rows(row_num).Item(0))
        ' The first column holds the field name. Only the part before the first dot is matched, so
        ' "RDT_StageDiff1.x" is treated as "RDT_StageDiff1".
        field_val = field_val.ToString().Split(".")(0)
        ' select case  using row_num or field name


        Select Case field_val

            Case "RDT_StageDiff1", "RDT_StageDiff2", "RDT_StageDiff3", "RDT_StageDiff4", "RDT_StageDiff5"       ' min = -20 because value 40Kpa is the same as value -20 because automatic repetition 
                ' Limits go through DiffToView so they are in the same units as the value typed in
                ' the grid.
                max_value = DiffToView(55.6)
                min_value = DiffToView(-20)
            Case "RDT2_StageDiff1", "RDT2_StageDiff2", "RDT2_StageDiff3", "RDT2_StageDiff4", "RDT2_StageDiff5"     ' min = -20 because value 40Kpa is the same as value -20 because automatic repetition
                max_value = DiffToView(55.6)
                min_value = DiffToView(-20)


            ' Rows not named as differentials, which are the type rows, are accepted after the
            ' generic check with no range test.
            Case Else
                'no validation: update the help array and the table

                If help_array IsNot Nothing Then
                    help_array(row_num, col_num) = value
                End If

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                Return m_objCheckValidationResult

        End Select

        ' verify that the value pass the user specific validations test, 
        If CheckMinMaxValue(value, min_value, max_value) = False Then

            ' Out of range: the edit is replaced by the last accepted value, and the message is
            ' returned as a language key.
            m_objCheckValidationResult.ErrorCode = -9997
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            'validation: take old value from help_array
            ' and return it to the table
            If help_array IsNot Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
            Return m_objCheckValidationResult
        Else

            If help_array IsNot Nothing Then
                help_array(row_num, col_num) = value
            End If

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        End If

        Return m_objCheckValidationResult


    End Function

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)


    End Sub

    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)


    End Sub
End Class
