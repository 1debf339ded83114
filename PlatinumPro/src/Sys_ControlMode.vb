Imports DalnoMex


''' <summary>
''' Three one-byte control modes for light, temperature/pressure alarms and ventilation. The
''' ventilation row exists only in WITH_VENT_MODE.
''' </summary>
Public Class Sys_ControlMode
    Inherits cPlatinumProTable

    ' data structure
    Private Structure SysControlMode

        ' the order of the struct elements must match the 
        ' DLL struct order and size
        Public LightIntensity As Byte
        Public TempPressureAlarms As Byte
        Public VentilationLevel As Byte


    End Structure

    ' the actual place holder for this table data
    Private SysSetting As SysControlMode

    Public Sub New()
        MyBase.New()
        ' assign table ID command
        m_intTableCommandID = 90

        enable_send_to = True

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

        ' All three bytes are always transferred whatever the vent mode, so the buffer size stays
        ' fixed. Without a ventilation row, VentilationLevel keeps the value last read and is sent
        ' back unchanged.
        ElementConverterA(conv_buf, SysSetting.LightIntensity, data_direction, data_size)
        ElementConverterA(conv_buf, SysSetting.TempPressureAlarms, data_direction, data_size)
        ElementConverterA(conv_buf, SysSetting.VentilationLevel, data_direction, data_size)

    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean

        Try

            ' In OPEN_LAB_MODE the ventilation row is dropped from the table definition. Any
            ' exception makes this return False instead of propagating.
            If m_objProgramSetup.VentMode = DalnoMex.VentMode.OPEN_LAB_MODE Then
                RemoveRowMDTByFieldName("SysPar_ControlMode_VentilationLevel")
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ' define the number of table columns and rows
    Public Overrides Sub SetRowsAndColsNum()

        ' Set number of columns

        m_intTableTotalColumns = 2

        ' set number of rows
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.WITH_VENT_MODE Then
            ' This row count must agree with the vent-mode guards in
            ' ConvertDataFromStructureToDataTable and UpdateStruct. Row 2 is touched only when
            ' there are 3 rows.
            m_intTableTotalRows = 3
        Else
            m_intTableTotalRows = 2
        End If

    End Sub


    ' convert the data structure to a data table
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' enter data to data table
        dg_table(0, 1) = SysSetting.LightIntensity
        dg_table(1, 1) = SysSetting.TempPressureAlarms
        ' Row 2 exists only in this mode; writing it otherwise would index past the grid.
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.WITH_VENT_MODE Then
            dg_table(2, 1) = SysSetting.VentilationLevel
        End If

        UpdateHelpArray(dg_table)

    End Sub


    ' update structure from the table
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' update structure from the table
        SysSetting.LightIntensity = dg_table(0, 1)
        SysSetting.TempPressureAlarms = dg_table(1, 1)
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.WITH_VENT_MODE Then
            SysSetting.VentilationLevel = dg_table(2, 1)
        End If
    End Sub


    ' define number values limits if required.
    ' return values are min and max values that the value in the specified position may have
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer,
                                             ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

    End Function
    ' check for any value validations issues
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer,
                                              ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_value As Object = 0
        Dim max_value As Object = 0

        Dim value_struct_min_max As New NumricMinMaxValueObject

        ' verify that the value pass the Generic validations test
        ' it is recommended to allow generic check first
        '
        ' example for generic limitations:
        '   value is empty, value isn't convertible to the field value type etc.

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        If CheckDefaultValidation(value) <> 0 Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' verify that the value pass the user specific validations test, 
        Dim field_val As String = CStr(TableDataBeforeChange.Rows(row_num).Item(0))
        field_val = field_val.ToString().Split(".")(0)

        ' select case  using row_num or field name
        Select Case row_num

            Case 0
                max_value = 100
                min_value = 0

            Case 1
                'non numbers value 1 = On 0 = Off 2 = Auto!!!    
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                Return m_objCheckValidationResult

            Case 2
                max_value = 30
                min_value = 0

        End Select

        ' verify that the value pass the user specific validations test, 
        If CheckMinMaxValue(value, min_value, max_value) = False Then

            ' A rejected value is replaced by the last accepted one from help_array.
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

End Class
