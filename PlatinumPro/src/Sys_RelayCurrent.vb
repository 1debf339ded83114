Imports DalnoMex


''' <summary>
''' The zero relay current as a single-precision value in one grid row.
''' </summary>
Public Class Sys_RelayCurrent
    Inherits cPlatinumProTable

    ' the actual place holder for this table data
    Dim ZeroRelayCurrent As Single

    Public Sub New()
        MyBase.New()
        ' assign table ID command
        m_intTableCommandID = 116

        enable_send_to = True
    End Sub


    ' override the table initialization function and save needed variables
    ' this function is called from ValidationsInit 
    ' for filling PC stet up infotmation
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub


    ' copy data from internal structure to array and the other way around
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' create measn to convert the data of each element in the structure
        ' to the byte array used for communication.
        Dim data_size As Integer = 1

        ' This one Single is the whole table in the device buffer.
        ElementConverterA(conv_buf, ZeroRelayCurrent, data_direction, data_size)

    End Sub


    ' define the number of table columns and rows
    Public Overrides Sub SetRowsAndColsNum()

        ' Set number of columns

        m_intTableTotalColumns = 2

        ' set number of rows

        m_intTableTotalRows = 1

    End Sub


    ' convert the data structure to a data table
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Integer = 0

        ' Shown as stored, with no unit conversion, unlike the differentials that go through
        ' DiffToView.
        dg_table(i, 1) = ZeroRelayCurrent

        UpdateHelpArray(dg_table)
    End Sub


    ' update structure from the table
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' update structure from the table
        Dim i As Integer = 0

        ' The cell value is converted to Single implicitly, so a non-numeric cell raises an
        ' InvalidCastException.
        ZeroRelayCurrent = dg_table(i, 1)

    End Sub


    ' check for any value validations issues
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer,
                                              ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_value As Object = 0
        Dim max_value As Object = 9.9
        Dim value_struct_min_max As NumricMinMaxValueObject = New NumricMinMaxValueObject
        ' verify that the value pass the Generic validations test
        ' it is recommended to allow generic check first
        '
        ' example for generic limitations:
        '   value is empty, value isn't convertible to the field value type etc.

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        ' On a generic failure the cell reverts to help_array. Otherwise the value is accepted
        ' with no range test and becomes the new restore value.
        If CheckDefaultValidation(value) <> 0 Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        'no validation: update the help array and the table

        help_array(row_num, col_num) = value


        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Return m_objCheckValidationResult


    End Function


End Class
