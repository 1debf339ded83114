' Holds a controller table of 15 external start/stop conditions per program and shows it as a
' 15-row, 10-column grid. CopyData moves the raw record to and from conv_buf,
' ConvertDataFromStructureToDataTable and UpdateStruct copy the condition fields between that
' record and the grid, and CheckValidation judges each cell edit against the rest of its row.
' Cross-column rules read help_array, which ConvertDataFromStructureToDataTable fills and
' CheckValidation keeps in step with accepted edits, so the grid must be filled before edits are
' checked. The analog sensor setup is only used to bound the start and stop value columns.
Imports DalnoMex
Imports SolnoLio

Public Class ProgExtCondition : Inherits cIrrigationTable
    Private Const QTY_EXTERNAL_CON As Integer = 15
    Private Const MAX_GEN_ANALOG_SENSORS As Integer = 22
    Private Const MAX_DRY_CON_SENSORS As Integer = 16
    Private Const FIRST_DRY_CON_SENSOR As Integer = 1
    ''' <summary>
    ''' Sensor indices 1 to 16 are dry contacts and 17 upward are analog sensors; isAnalogSensor
    ''' draws the line at MAX_DRY_CON_SENSORS, so index 0 counts as a dry contact.
    ''' </summary>
    Private Const FIRST_ANALOG_SENSOR As Integer = 17

    ''' <summary>
    ''' One row of the grid; the field order here is not the transfer order, which CopyData fixes on
    ''' its own.
    ''' </summary>
    Private Structure ProgExtConditionData
        Dim start_dry_con As Byte       'starting condition, valid entires 1 - 16
        Dim trigger_type As Byte        'valid entries 0 - off,1 - Start on, 2 - stop on , 3 - start & stop on
        Dim stop_dry_con As Byte        'stopping condition,  valid entries 0 - 16
        Dim from_time As UInt32
        Dim to_time As UInt32
        ''' <summary>
        ''' The two *_logic_con_num fields are transferred by CopyData but never shown in the grid
        ''' or written by UpdateStruct, so they keep whatever value was last received.
        ''' </summary>
        Dim start_anal_logic_con_num As Byte    'APPLICATION USE
        Dim start_anal_logic_con As Byte
        Dim start_anal_value As Single
        Dim stop_anal_logic_con_num As Byte     'APPLICATION USE
        Dim stop_anal_logic_con As Byte
        Dim stop_anal_value As Single
    End Structure

    ''' <summary>
    ''' Per-analog-sensor range; min_val and max_val become the allowed bounds of a start or stop
    ''' value that uses that sensor.
    ''' </summary>
    Private Structure AnalogOutputMinMax
        Dim gen_sen_type As UInt32
        Dim min_val As Single
        Dim max_val As Single

    End Structure

    Private Structure ExtConditionStruct
        Dim prog_ext_condition As ProgExtConditionData()
        Dim gen_analog_input_setup As AnalogOutputMinMax()
        ''' <summary>
        ''' Sizes both arrays from the constants, giving 15 condition records and 22 analog setups,
        ''' so sizeof and CopyData always see full-length arrays.
        ''' </summary>
        Public Sub New(ByVal Qty As Byte)
            ReDim prog_ext_condition(QTY_EXTERNAL_CON - 1)
            ReDim gen_analog_input_setup(MAX_GEN_ANALOG_SENSORS - 1)
        End Sub
    End Structure
    Private m_structExtCondition As New ExtConditionStruct(0)

    ''' <summary>
    ''' Grid column indices shared by the grid methods, CheckValidation and help_array; column 0
    ''' holds only the displayed row number.
    ''' </summary>
    Const ROW_NUM_COL As Byte = 0
    Const FROM_TIME_COL As Byte = 1
    Const TO_TIME_COL As Byte = 2
    Const START_DRY_CON As Byte = 3
    Const TRIGGER_TYPE_COL As Byte = 4
    Const STOP_DRY_CON_COL As Byte = 5
    Const OPER_TO_START_COL As Byte = 6
    Const START_VALUE_COL As Byte = 7
    Const OPER_TO_STOP_COL As Byte = 8
    Const STOP_VALUE_COL As Byte = 9

    Dim m_objStruct(MAX_DRY_CON_SENSORS - 1, 10) As Byte

    Public Sub New()
        ' Command 118 identifies this table in exchanges with the controller.
        m_intTableCommandID = 118
        m_enumTableVersion = TableVersion.Version1
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The whole structure is one record, so record size and total table size are equal; it
        ' must run after the constructor has allocated the arrays or the size would miss them.
        struct_size = Utilities.sizeof(m_structExtCondition)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim j As Integer
        Dim s As Object
        Dim tempInt As Integer = 1

        ' The call order sets the byte layout in conv_buf, the same for reading and writing: all
        ' 15 condition records, field by field, then all 22 analog setups, so a reorder here
        ' changes the layout the controller sees.
        For j = 0 To QTY_EXTERNAL_CON - 1
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).start_dry_con, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).trigger_type, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).stop_dry_con, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).from_time, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).to_time, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).start_anal_logic_con_num, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).start_anal_logic_con, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).start_anal_value, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).stop_anal_logic_con_num, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).stop_anal_logic_con, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.prog_ext_condition(j).stop_anal_value, data_direction, tempInt, IsBigEndian)
        Next

        ' The analog setups follow the condition records in the same buffer, so they are read and
        ' written with every transfer even though the grid never shows them.
        For i = 0 To MAX_GEN_ANALOG_SENSORS - 1
            Utilities.ElementConverter(conv_buf, m_structExtCondition.gen_analog_input_setup(i).gen_sen_type, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.gen_analog_input_setup(i).min_val, data_direction, tempInt, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structExtCondition.gen_analog_input_setup(i).max_val, data_direction, tempInt, IsBigEndian)
        Next
    End Sub

    ''' <summary>
    ''' No extra preparation is needed for this table, so it reports success.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Return True

        Catch ex As System.Exception
            Utilities.WriteErrorToFile("Selector", "PrepareMDT", 0, 0, ex.Message,, False)
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Ten columns match indices 0 to 9 of the column constants, one row per external
        ' condition.
        m_intTableTotalColumns = 10
        m_intTableTotalRows = QTY_EXTERNAL_CON
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim j As Integer
        Try
            For j = 0 To QTY_EXTERNAL_CON - 1
                ' Rows are shown numbered from 1 while the array and grid rows start at 0.
                dg_table.AddData(j + 1, j, ROW_NUM_COL)
                ' Times are stored as numbers and turned into display text; UpdateStruct uses
                ' FromTimeToNum for the reverse.
                dg_table.AddData(Utilities.FromNumToTime(m_structExtCondition.prog_ext_condition(j).from_time), j, 1)
                dg_table.AddData(Utilities.FromNumToTime(m_structExtCondition.prog_ext_condition(j).to_time), j, 2)
                dg_table.AddData(m_structExtCondition.prog_ext_condition(j).start_dry_con, j, START_DRY_CON)
                dg_table.AddData(m_structExtCondition.prog_ext_condition(j).trigger_type, j, TRIGGER_TYPE_COL)
                dg_table.AddData(m_structExtCondition.prog_ext_condition(j).stop_dry_con, j, STOP_DRY_CON_COL)
                dg_table.AddData(m_structExtCondition.prog_ext_condition(j).start_anal_logic_con, j, OPER_TO_START_COL)
                dg_table.AddData(m_structExtCondition.prog_ext_condition(j).start_anal_value, j, START_VALUE_COL)
                dg_table.AddData(m_structExtCondition.prog_ext_condition(j).stop_anal_logic_con, j, OPER_TO_STOP_COL)
                dg_table.AddData(m_structExtCondition.prog_ext_condition(j).stop_anal_value, j, STOP_VALUE_COL)
            Next
            ' Refreshes help_array from the grid so CheckValidation can compare a new value with
            ' the other cells of its row.
            UpdateHelpArray(dg_table)
        Catch ex As System.Exception
            Utilities.WriteErrorToFile("Selector", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString,, False)
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim row_index As Integer
        Try
            For row_index = 0 To QTY_EXTERNAL_CON - 1
                ' Reads every row back from the grid; if a conversion throws, rows already
                ' processed keep their new values and the rest stay unchanged.
                m_structExtCondition.prog_ext_condition(row_index).from_time = Utilities.FromTimeToNum(dg_table.Item(row_index, FROM_TIME_COL, -1))
                m_structExtCondition.prog_ext_condition(row_index).to_time = Utilities.FromTimeToNum(dg_table.Item(row_index, TO_TIME_COL, -1))
                m_structExtCondition.prog_ext_condition(row_index).start_dry_con = dg_table.Item(row_index, START_DRY_CON, -1)
                m_structExtCondition.prog_ext_condition(row_index).trigger_type = dg_table.Item(row_index, TRIGGER_TYPE_COL, -1)
                m_structExtCondition.prog_ext_condition(row_index).stop_dry_con = dg_table.Item(row_index, STOP_DRY_CON_COL, -1)
                m_structExtCondition.prog_ext_condition(row_index).start_anal_logic_con = dg_table.Item(row_index, OPER_TO_START_COL, -1)
                m_structExtCondition.prog_ext_condition(row_index).start_anal_value = dg_table.Item(row_index, START_VALUE_COL, -1)
                m_structExtCondition.prog_ext_condition(row_index).stop_anal_logic_con = dg_table.Item(row_index, OPER_TO_STOP_COL, -1)
                m_structExtCondition.prog_ext_condition(row_index).stop_anal_value = dg_table.Item(row_index, STOP_VALUE_COL, -1)
            Next
        Catch ex As System.Exception
            Utilities.WriteErrorToFile("Selector", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString,, False)
            ' Tells the caller not to send a record that was only partly updated.
            AbortTransmit = True
        End Try
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Const DRY_CONDITION_MSG As String = "Irrigation_Ext_Cond_Msg0"
        Const COMPITABLE_SENSORS_MSG As String = "Irrigation_Ext_Cond_Msg1"
        Const ANALOG_SENSOR_MSG As String = "Irrigation_Ext_Cond_Msg2"

        ' Edits are made on a copy of the pre-change table, so accepted changes and any dependent
        ' cells the caller must apply all come back in CheckValidationChanges.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy

        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.VALID_DATA
        m_objCheckValidationResult.ErrorMsg = ""

        ' When the generic check fails, the result goes back as it stands and neither the grid
        ' copy nor help_array takes the value.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.VALID_DATA Then
            Return (m_objCheckValidationResult)
        End If

        Select Case col_num
            Case START_DRY_CON
                ' The stop sensor is forced to the new start sensor's type only when the two types
                ' differ and trigger type is not 2, since under trigger type 2 the stop sensor has
                ' already been cleared to 0; for example with stop sensor 5, trigger 1 and a new
                ' start of 20, the stop sensor becomes 17.
                If (Not isSensorsTypeCompitable(value, help_array(row_num, STOP_DRY_CON_COL))) _
                   AndAlso (Not (help_array(row_num, TRIGGER_TYPE_COL) = 2)) Then
                    ' For an analog start only the start value is zeroed, while switching to a dry
                    ' start zeroes all four operator and value columns.
                    If isAnalogSensor(value) Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(STOP_DRY_CON_COL) = FIRST_ANALOG_SENSOR
                        help_array(row_num, STOP_DRY_CON_COL) = FIRST_ANALOG_SENSOR
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(START_VALUE_COL) = 0
                        help_array(row_num, START_VALUE_COL) = 0
                    Else
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(STOP_DRY_CON_COL) = FIRST_DRY_CON_SENSOR
                        help_array(row_num, STOP_DRY_CON_COL) = FIRST_DRY_CON_SENSOR
                        ResetStartStopConditionFields(row_num)
                    End If
                End If
            Case TRIGGER_TYPE_COL
                ' Trigger type 2 clears the stop sensor, its operator and its value, and the
                ' STOP_* cases below then refuse edits to them.
                If (value = 2) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(STOP_DRY_CON_COL) = 0
                    help_array(row_num, STOP_DRY_CON_COL) = 0
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(OPER_TO_STOP_COL) = 0
                    help_array(row_num, OPER_TO_STOP_COL) = 0
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(STOP_VALUE_COL) = 0
                    help_array(row_num, STOP_VALUE_COL) = 0
                End If
            Case STOP_DRY_CON_COL
                If help_array(row_num, TRIGGER_TYPE_COL) = 2 Then
                    Return (GetError(row_num, col_num, DRY_CONDITION_MSG))
                ElseIf (Not isSensorsTypeCompitable(help_array(row_num, START_DRY_CON), value)) Then
                    Return (GetError(row_num, col_num, COMPITABLE_SENSORS_MSG))
                Else
                    ' A new stop sensor has its own range, so the old stop value is zeroed rather
                    ' than kept outside it.
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(STOP_VALUE_COL) = 0
                    help_array(row_num, STOP_VALUE_COL) = 0
                End If
            ' Operators and values only apply to analog sensors; for example a start sensor of 3
            ' rejects any edit to the start operator.
            Case OPER_TO_START_COL
                If (Not isAnalogSensor(help_array(row_num, START_DRY_CON))) Then
                    Return (GetError(row_num, col_num, ANALOG_SENSOR_MSG))
                End If
            Case START_VALUE_COL
                If (Not isAnalogSensor(help_array(row_num, START_DRY_CON))) Then
                    Return (GetError(row_num, col_num, ANALOG_SENSOR_MSG))
                End If
            Case OPER_TO_STOP_COL
                If (help_array(row_num, TRIGGER_TYPE_COL) = 2) Then
                    Return (GetError(row_num, col_num, DRY_CONDITION_MSG))
                ElseIf (Not isAnalogSensor(help_array(row_num, STOP_DRY_CON_COL))) Then
                    Return (GetError(row_num, col_num, ANALOG_SENSOR_MSG))
                End If
            Case STOP_VALUE_COL
                If (help_array(row_num, TRIGGER_TYPE_COL) = 2) Then
                    Return (GetError(row_num, col_num, DRY_CONDITION_MSG))
                ElseIf (Not isAnalogSensor(help_array(row_num, STOP_DRY_CON_COL))) Then
                    Return (GetError(row_num, col_num, ANALOG_SENSOR_MSG))
                End If

        End Select

        ' Only edits that reach this point are stored, in both the change copy and help_array, so
        ' help_array always holds the last accepted row.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return (m_objCheckValidationResult)
    End Function

    ''' <summary>
    ''' Zeroes the start and stop operator and value columns in both the change copy and help_array;
    ''' its return value carries nothing.
    ''' </summary>
    Private Function ResetStartStopConditionFields(ByVal row_num As Integer)
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(OPER_TO_START_COL) = 0
        help_array(row_num, OPER_TO_START_COL) = 0
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(START_VALUE_COL) = 0
        help_array(row_num, START_VALUE_COL) = 0
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(OPER_TO_STOP_COL) = 0
        help_array(row_num, OPER_TO_STOP_COL) = 0
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(STOP_VALUE_COL) = 0
        help_array(row_num, STOP_VALUE_COL) = 0

        Return Nothing
    End Function

    Private Function GetError(ByVal row_num As Integer, ByVal col_num As Integer, ByVal msg As String) As CheckValidationResult
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.PROGRAM_EXT_CHECK_VALID_MSG
        m_objCheckValidationResult.ErrorMsg = SetLanguageKey(msg, New List(Of String))
        ' Puts the last accepted value from help_array back into the rejected cell, so the grid
        ' reverts instead of keeping the bad entry.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        Return (m_objCheckValidationResult)
    End Function

    ''' <summary>
    ''' Start and stop values take their limits from the sensor chosen in the same row of dt_table;
    ''' every other column gets 0 to 9999.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim sensorIndex As Single

        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case START_VALUE_COL
                sensorIndex = dt_table.Rows(row_num).Item(START_DRY_CON)
            Case STOP_VALUE_COL
                sensorIndex = dt_table.Rows(row_num).Item(STOP_DRY_CON_COL)
            Case Else
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 9999
                Return (m_objNumricMinMaxValue)
        End Select

        Return ExtractBoundariesFromSensor(sensorIndex)
    End Function

    Private Function ExtractBoundariesFromSensor(ByVal sensorIndex As Integer) As NumricMinMaxValueObject
        Dim analogSensorNum As Integer

        If (isAnalogSensor(sensorIndex)) Then
            ' Analog indices from 17 map onto gen_analog_input_setup from 0, so 17 reads entry 0
            ' and 38 reads entry 21, the last of the 22.
            analogSensorNum = sensorIndex - MAX_DRY_CON_SENSORS - 1
            m_objNumricMinMaxValue.MaxValue = m_structExtCondition.gen_analog_input_setup(analogSensorNum).max_val
            m_objNumricMinMaxValue.MinValue = m_structExtCondition.gen_analog_input_setup(analogSensorNum).min_val
        Else
            ' A dry-contact sensor has no configured range, so the same 0 to 9999 bounds as other
            ' columns apply.
            m_objNumricMinMaxValue.MinValue = 0
            m_objNumricMinMaxValue.MaxValue = 9999
        End If

        Return (m_objNumricMinMaxValue)
    End Function

    Private Function isAnalogSensor(ByVal sensorIndex As Integer) As Boolean
        ' Any index above 16 counts as analog; there is no upper limit check here.
        isAnalogSensor = (sensorIndex > MAX_DRY_CON_SENSORS)
    End Function

    Private Function isSensorsTypeCompitable(ByVal firstSensorIndex As Integer, ByVal secondSensorIndex As Integer) As Boolean
        ' Two sensors are compatible when both are analog or both are dry, so 0 and 5 match while
        ' 5 and 17 do not.
        isSensorsTypeCompitable = (isAnalogSensor(firstSensorIndex) = isAnalogSensor(secondSensorIndex))
    End Function
End Class
