' Holds eight EC and pH alarm limits as Single values in one record. CopyData moves them between
' conv_buf and the structure, starting after a header byte. ConvertDataFromStructureToDataTable
' puts them in column 1, rows 0 to 7, and UpdateStruct reads the same cells back, so the row order
' must match in both methods. CheckValidation accepts only numeric, minus-checked text and
' otherwise restores the cell from help_array.
Imports SolnoLio
Imports DalnoMex


''' <summary>
''' Alarm/EcPh_Change/DefinitionEcPhChange
''' </summary>
''' <remarks></remarks>
Public Class AlarmEcPhAlarmDefinition
    Inherits cIrrigationTable

    ''' <summary>
    ''' The field order here matches the order CopyData walks in and the rows 0 to 7 used by the
    ''' grid methods.
    ''' </summary>
    Private Structure AlarmEcPhAlarmDefinitionData
        Dim ec_low As Single

        Dim ec_high As Single

        Dim ph_low As Single

        Dim ph_high As Single

        Dim ec_pre_low As Single

        Dim ec_pre_high As Single

        Dim ec_emergency As Single

        Dim ph_emergency As Single
    End Structure

    Dim m_objStructData As AlarmEcPhAlarmDefinitionData

    Public Sub New()
        m_intTableCommandID = 142
        m_enumTableVersion = DalnoMex.TableVersion.v1
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Assigning a new structure sets all eight limits to 0 before the size is measured and
        ' before any data is copied in.
        m_objStructData = New AlarmEcPhAlarmDefinitionData
        struct_size = Utilities.sizeof(m_objStructData)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub


    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("EcPhAlarmDefinition", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The calls share one offset variable, so the eight Singles are laid out in the buffer in
        ' the order the calls are made.
        Dim iStart As Integer = 1

        'map first struct byte after header, they should be mapped structs
        Utilities.ElementConverter(conv_buf, m_objStructData.ec_low, data_direction, iStart, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.ec_high, data_direction, iStart, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.ph_low, data_direction, iStart, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.ph_high, data_direction, iStart, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.ec_pre_low, data_direction, iStart, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.ec_pre_high, data_direction, iStart, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.ec_emergency, data_direction, iStart, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.ph_emergency, data_direction, iStart, IsBigEndian)
    End Sub

    ''' <summary>
    ''' Two columns by eight rows. Only column 1 is filled here, one limit per row.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 8

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try


            ' Limits are written unconverted. Row 0 is ec_low through row 7 ph_emergency.
            dg_table.AddData(m_objStructData.ec_low, 0, 1)
            dg_table.AddData(m_objStructData.ec_high, 1, 1)
            dg_table.AddData(m_objStructData.ph_low, 2, 1)
            dg_table.AddData(m_objStructData.ph_high, 3, 1)
            dg_table.AddData(m_objStructData.ec_pre_low, 4, 1)
            dg_table.AddData(m_objStructData.ec_pre_high, 5, 1)
            dg_table.AddData(m_objStructData.ec_emergency, 6, 1)
            dg_table.AddData(m_objStructData.ph_emergency, 7, 1)


            UpdateHelpArray(dg_table)


        Catch ex As Exception
            Utilities.WriteErrorToFile("EcPhAlarmDefinition", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try

            ' Each grid cell is converted to Single. A non-numeric cell throws, the exception is
            ' logged and the transmit is aborted. Fields assigned before the failure keep their
            ' new values.
            m_objStructData.ec_low = dg_table.Item(0, 1)
            ' ec_high alone goes through CSng and IrrigationViewConverters.WaterToTransmit before
            ' it is stored. The other seven cells are assigned as they stand.
            m_objStructData.ec_high = IrrigationViewConverters.WaterToTransmit(CSng(dg_table.Item(1, 1)))
            m_objStructData.ph_low = dg_table.Item(2, 1)
            m_objStructData.ph_high = dg_table.Item(3, 1)
            m_objStructData.ec_pre_low = dg_table.Item(4, 1)
            m_objStructData.ec_pre_high = dg_table.Item(5, 1)
            m_objStructData.ec_emergency = dg_table.Item(6, 1)
            m_objStructData.ph_emergency = dg_table.Item(7, 1)

        Catch ex As Exception
            Utilities.WriteErrorToFile("Alarm Definition", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString())
            AbortTransmit = True
        End Try
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim column_index As Object = 0
        Dim row_index As Object = 0


        ' Same flow as the alarm settings table: reset, default check, restore on empty, then a
        ' numeric check that here applies to every column.
        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR Then
            Return m_objCheckValidationResult
        End If

        'special hadnle when value is empty
        If value.ToString = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' For example, "7.5" passes IsNumeric, but "abc" fails and the cell goes back to its
        ' help_array value. Or evaluates both checks every time.
        If Utilities.CheckMinus(value) = False Or IsNumeric(value) = False Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' help_array is updated only here, so it always holds the last accepted text for each
        ' cell.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function

End Class
