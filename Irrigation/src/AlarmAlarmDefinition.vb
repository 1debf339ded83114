' Holds one record of alarm-definition settings for an irrigation controller and moves it between
' a byte buffer, a 16-row grid and back. InitializeTable creates the record and sets its size, and
' CopyData reads or writes it field by field. ConvertDataFromStructureToDataTable fills the grid
' and help_array; CheckValidation vets each edit against help_array, and UpdateStruct writes the
' grid back into the record. The remote_Exp byte works as a bit mask of connected expansion boxes,
' and PrepareMDT uses it to drop grid rows for boxes that are absent.
Imports SolnoLio
Imports DalnoMex

Public Class AlarmAlarmDefinition
    Inherits cIrrigationTable
#Region " -- Structure of Alarm Alarm Definition -- "
    ''' <summary>
    ''' The record shared by CopyData, the grid conversions and UpdateStruct; InitializeTable
    ''' replaces it with a zeroed structure, so it must run before the other methods.
    ''' </summary>
    Private m_objStructData As AlarmAlarmDefinitionData
    ''' <summary>
    ''' Grid rows for the short-output level of the main unit and expansions 1 to 3; the same
    ''' constants are used to fill the grid, read it back and apply the 60 minimum in
    ''' CheckValidation.
    ''' </summary>
    Private Const ROW_Short_Output As Byte = 12
    Private Const ROW_Short_Output_Exp1 As Byte = 13
    Private Const ROW_Short_Output_Exp2 As Byte = 14
    Private Const ROW_Short_Output_Exp3 As Byte = 15

#End Region
#Region "IndexedProperties"
    ''' <summary>
    ''' Returns True if the expansion box with the given index (1..3) is connected
    ''' </summary>
    Default Public ReadOnly Property IsExpBoxConneted(ExpBoxIndex As Integer) As Boolean
        Get
            ' ConnectedExpBox is read as bits: bit 0 is box 1, bit 1 is box 2, bit 2 is box 3. For
            ' example, 5 (binary 101) gives True for boxes 1 and 3. Any value above 7 matches no
            ' case and leaves False.
            Dim res As Boolean = False
            Select Case ConnectedExpBox
                Case 0
                    res = False
                Case 1
                    res = (ExpBoxIndex = 1)
                Case 2
                    res = (ExpBoxIndex = 2)
                Case 3
                    res = (ExpBoxIndex = 1 Or ExpBoxIndex = 2)
                Case 4
                    res = (ExpBoxIndex = 3)
                Case 5
                    res = (ExpBoxIndex = 1 Or ExpBoxIndex = 3)
                Case 6
                    res = (ExpBoxIndex = 2 Or ExpBoxIndex = 3)
                Case 7
                    res = True
            End Select

            Return res
        End Get
    End Property

    Public ReadOnly Property ConnectedExpBox As Integer
        Get
            ' Raw byte as last loaded by CopyData; it is zero after InitializeTable, so every box
            ' counts as not connected until data is copied in.
            Return m_objStructData.remote_Exp
        End Get
    End Property

#End Region
#Region " -- Constructor -- "

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 31
        m_enumTableVersion = TableVersion.Ver1

    End Sub

#End Region
#Region " -- Public Functions of Main Table (Alarm Alarm Definition -- "

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_objStructData = New AlarmAlarmDefinitionData
        ' The table is one record, so record size and total data size both equal the structure
        ' size.
        struct_size = Utilities.sizeof(m_objStructData)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        Try

            ' Rows are removed by field name rather than by index, so each expansion's row goes
            ' whether or not earlier rows were already dropped; this depends on remote_Exp being
            ' loaded first.
            If Not IsExpBoxConneted(1) Then
                RemoveRowMDTByFieldName("AlarmAlarmDef_ShortOutputLevel_Ext1")
            End If
            If Not IsExpBoxConneted(2) Then
                RemoveRowMDTByFieldName("AlarmAlarmDef_ShortOutputLevel_Ext2")
            End If
            If Not IsExpBoxConneted(3) Then
                RemoveRowMDTByFieldName("AlarmAlarmDef_ShortOutputLevel_Ext3")
            End If

            Return True

        Catch ex As Exception
            WriteErrorToFile("AlarmDefinition", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Sub CopyData(data_direction As DataDirection)

        Dim first_index As Integer = 1

        ' Fields are passed in exactly the structure's declaration order with one shared
        ' first_index, and the same list serves both directions chosen by data_direction;
        ' reordering either list changes the buffer layout.
        ElementConverter(conv_buf, m_objStructData.remote_Exp, data_direction, first_index, IsBigEndian)

        ElementConverter(conv_buf, m_objStructData.water_fillup, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.stabilization_f_m, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.fert_leak_imp, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.no_flow_puls, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.flow_alarm_to_stop, data_direction, first_index, IsBigEndian)

        ElementConverter(conv_buf, m_objStructData.num_irrg_without_drn, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.short_circuit_to_stop, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.identify_negative_leak, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.water_leak_time, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.short_output_level, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.short_output_level_ext1, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.short_output_level_ext2, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.short_output_level_ext3, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.dose_flow_diff, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.water_leak_imp, data_direction, first_index, IsBigEndian)
        ElementConverter(conv_buf, m_objStructData.low_press_alarm, data_direction, first_index, IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Column 1 holds the values; rows 0 to 15 match the row numbers used in
        ' ConvertDataFromStructureToDataTable and UpdateStruct.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 16
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        Try
            ' Grid rows follow a different order from the buffer, e.g. water_leak_imp is row 1
            ' here but the second-to-last field in CopyData. Rows 1, 2 and 10 pass through view
            ' converters, and UpdateStruct applies the matching inverse for each.
            dg_table.AddData(m_objStructData.water_fillup, 0, 1)
            dg_table.AddData(IrrigationViewConverters.WaterToView(m_objStructData.water_leak_imp), 1, 1)
            dg_table.AddData(Utilities.FromSecondsToHHMM(m_objStructData.water_leak_time), 2, 1)
            dg_table.AddData(m_objStructData.identify_negative_leak, 3, 1)
            dg_table.AddData(m_objStructData.stabilization_f_m, 4, 1)
            dg_table.AddData(m_objStructData.fert_leak_imp, 5, 1)
            dg_table.AddData(m_objStructData.dose_flow_diff, 6, 1)
            dg_table.AddData(m_objStructData.no_flow_puls, 7, 1)
            dg_table.AddData(m_objStructData.flow_alarm_to_stop, 8, 1)
            dg_table.AddData(m_objStructData.num_irrg_without_drn, 9, 1)
            dg_table.AddData(PressureToView(m_objStructData.low_press_alarm), 10, 1)
            dg_table.AddData(m_objStructData.short_circuit_to_stop, 11, 1)
            dg_table.AddData(m_objStructData.short_output_level, ROW_Short_Output, 1)
            dg_table.AddData(m_objStructData.short_output_level_ext1, ROW_Short_Output_Exp1, 1)
            dg_table.AddData(m_objStructData.short_output_level_ext2, ROW_Short_Output_Exp2, 1)
            dg_table.AddData(m_objStructData.short_output_level_ext3, ROW_Short_Output_Exp3, 1)
            ' Snapshots the shown values into help_array, which CheckValidation uses to restore a
            ' cell when an edit is rejected.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            WriteErrorToFile("Alarm Reset", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Try
            ' Fields are assigned in row order. If one conversion throws, the fields before it are
            ' already updated and the fields after it keep their old values; the error is
            ' logged and the transmit is aborted.
            m_objStructData.water_fillup = dg_table.Item(0, 1)
            m_objStructData.water_leak_imp = IrrigationViewConverters.WaterToTransmit(dg_table.Item(1, 1))
            ' Row 2 is HH:MM text and is turned back into the number that FromSecondsToHHMM
            ' displayed.
            m_objStructData.water_leak_time = FromTimeHHMMToNum(dg_table.Item(2, 1))
            m_objStructData.identify_negative_leak = dg_table.Item(3, 1)
            m_objStructData.stabilization_f_m = dg_table.Item(4, 1)
            m_objStructData.fert_leak_imp = dg_table.Item(5, 1)
            m_objStructData.dose_flow_diff = dg_table.Item(6, 1)
            m_objStructData.no_flow_puls = dg_table.Item(7, 1)
            m_objStructData.flow_alarm_to_stop = dg_table.Item(8, 1)
            m_objStructData.num_irrg_without_drn = dg_table.Item(9, 1)
            m_objStructData.low_press_alarm = PressureToTransmit(dg_table.Item(10, 1))
            m_objStructData.short_circuit_to_stop = dg_table.Item(11, 1)
            m_objStructData.short_output_level = dg_table.Item(ROW_Short_Output, 1)
            m_objStructData.short_output_level_ext1 = dg_table.Item(ROW_Short_Output_Exp1, 1)
            m_objStructData.short_output_level_ext2 = dg_table.Item(ROW_Short_Output_Exp2, 1)
            m_objStructData.short_output_level_ext3 = dg_table.Item(ROW_Short_Output_Exp3, 1)
        Catch ex As Exception
            WriteErrorToFile("Alarm Definition", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString)
            AbortTransmit = True
        End Try
    End Sub

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        ' Starts from the table as it was before the edit, so returning early leaves that state
        ' untouched.
        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        If CheckDefaultValidation(value) <> CheckValidErrorCodes.ValidNoError Then
            Return m_objCheckValidationResult
        Else

            ' An empty entry is not accepted; the cell reverts to the last value kept in
            ' help_array.
            If value.ToString = vbNullString Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If

            ' Row 2 holds the leak time as HH:MM text.
            If Not Utilities.CheckMinus(value) <> 0 Or (row_num <> 2 And Not IsNumeric(value)) Then
                ' Reached when CheckMinus returns 0, because Not applies to the whole <>
                ' comparison. It is also reached when a row other than 2 holds non-numeric text,
                ' since And binds tighter than Or. The cell reverts to its previous value.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If


            Select Case row_num

                Case ROW_Short_Output, ROW_Short_Output_Exp1, ROW_Short_Output_Exp2, ROW_Short_Output_Exp3
                    ' value is a String compared as a number, so short-output levels from just
                    ' above 0 up to 59 are raised to 60. For example, "30" becomes "60", "0" stays
                    ' 0 and "75" stays 75.
                    If value > 0 And value < 60 Then
                        value = 60
                    End If
            End Select

            ' The accepted value goes both to the change table and to help_array, so a later
            ' rejected edit reverts to this value.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            help_array(row_num, col_num) = value

            Return m_objCheckValidationResult
        End If

    End Function

#End Region

    ''' <summary>
    ''' Declaration order defines the record layout: nine bytes, six UInt16 fields and two Singles.
    ''' InitializeTable's size and CopyData's call order both depend on it, so fields must be added
    ''' or moved in all three places together.
    ''' </summary>
    Private Structure AlarmAlarmDefinitionData
        Dim remote_Exp As Byte
        Dim water_fillup As Byte
        Dim stabilization_f_m As Byte
        Dim fert_leak_imp As Byte
        Dim no_flow_puls As Byte
        Dim flow_alarm_to_stop As Byte
        Dim num_irrg_without_drn As Byte
        Dim short_circuit_to_stop As Byte
        Dim identify_negative_leak As Byte
        ''' <summary>
        ''' Shown in the grid as HH:MM via FromSecondsToHHMM.
        ''' </summary>
        Dim water_leak_time As UInt16
        Dim short_output_level As UInt16
        Dim short_output_level_ext1 As UInt16
        Dim short_output_level_ext2 As UInt16
        Dim short_output_level_ext3 As UInt16
        Dim dose_flow_diff As UInt16
        ''' <summary>
        ''' Both Single fields go through converters: WaterToView/WaterToTransmit for this one, and
        ''' PressureToView/PressureToTransmit for low_press_alarm.
        ''' </summary>
        Dim water_leak_imp As Single
        Dim low_press_alarm As Single
    End Structure

End Class
