' Holds one pressure-control settings table in three binary layouts and moves it between a byte
' buffer, a grid and the in-memory structure. Every public entry point checks Table_Version: 1
' uses Preesure, 2 uses Preesure_Ver9, and any other value uses Preesure_Ver13, so Table_Version
' must be set before any call. CopyData fills or drains conv_buf for the active layout.
' ConvertDataFromStructureToDataTable then writes the fields into column 1 of the grid, one
' setting per row, and UpdateStruct reads the edited grid back into the same structure.
' GetMinMaxValue supplies the allowed range for each row.
Imports DalnoMex
Imports SolnoLio
Public Class ControlPressure
    Inherits cAC2000Table
    ''' <summary>
    ''' Layout for Table_Version 1 with ten settings. The grid maps them as t_winter row 0, max 1,
    ''' t_summer 2, min 3, alarm_lo 4, alarm_hi 5, open 6, close 7, delay 8 and hys 9.
    ''' </summary>
    Public Structure Preesure
        Dim open As Byte
        Dim close As Byte
        Dim delay As Byte
        Dim min As Int16
        Dim max As Int16
        Dim alarm_lo As Int16
        Dim alarm_hi As Int16
        Dim hys As Int16
        Dim t_winter As Single
        Dim t_summer As Single
    End Structure
    ''' <summary>
    ''' Layout for Table_Version 2. It drops open, close and delay, so the grid has rows 0 to 6 and
    ''' hys moves up to row 6.
    ''' </summary>
    Public Structure Preesure_Ver9
        Dim min As Int16    'Note that the order here is important for copydata...
        Dim max As Int16
        Dim alarm_lo As Int16
        Dim alarm_hi As Int16
        Dim hys As Int16
        Dim t_winter As Single
        Dim t_summer As Single
    End Structure
    'DIFFS data structure
    Public Structure Preesure_Ver13
        ''' <summary>
        ''' Layout for any Table_Version other than 1 or 2. The five pressure settings are single
        ''' bytes here rather than Int16, so each one takes less buffer space and is limited to 0 to
        ''' 255.
        ''' </summary>
        Dim min As Byte    'Note that the order here is important for copydata...
        Dim max As Byte
        Dim alarm_lo As Byte
        Dim alarm_hi As Byte
        Dim hys As Byte
        Dim t_winter As Single
        Dim t_summer As Single
    End Structure
    ''' <summary>
    ''' Only the field that matches the current Table_Version is read or written; the other two keep
    ''' whatever values they last held.
    ''' </summary>
    Dim m_structPressure As Preesure
    Dim m_structPressure_Ver9 As Preesure_Ver9
    Dim m_structPressure_Ver13 As Preesure_Ver13
    ''' <summary>
    ''' Sets the identifiers the base class uses for this table: the command ID, the name
    ''' "Pressure", and the flag that allows the table to be sent.
    ''' </summary>
    Sub New()
        MyBase.New()
        m_intTableCommandID = eTableID.Tableii_Pressure
        m_strTableName = "Pressure"
        enable_send_to = True
    End Sub
    ''' <summary>
    ''' Any version other than 1 or 2, including 0 or an unexpected number, falls through to the
    ''' Ver13 layout.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If (Table_Version = 1) Then
            CopyDataVer1(data_direction)
        ElseIf (Table_Version = 2) Then
            CopyDataVer2(data_direction)
        Else
            CopyDataVer3(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' The same i is handed to every call in turn, and data_direction lets one routine serve
        ' both reading and writing. The call order therefore fixes which buffer position each
        ' field maps to, and it must follow the structure's field order.
        Dim i As Integer = 1
        'Here we will define the intrface between the UI and the Data Table
        ElementConverter(conv_buf, m_structPressure.open, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure.close, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure.delay, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure.min, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure.max, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure.alarm_lo, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure.alarm_hi, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure.hys, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure.t_winter, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure.t_summer, data_direction, i, IsBigEndian)
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        ' Same scheme as version 1 but with only seven fields; open, close and delay take no
        ' buffer space.
        Dim i As Integer = 1
        'Here we will define the intrface between the UI and the Data Table
        ElementConverter(conv_buf, m_structPressure_Ver9.min, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver9.max, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver9.alarm_lo, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver9.alarm_hi, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver9.hys, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver9.t_winter, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver9.t_summer, data_direction, i, IsBigEndian)
    End Sub
    'difss data convert
    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)
        ' The five Byte pressure fields come before the two Single temperatures, matching the
        ' Preesure_Ver13 declaration order.
        Dim i As Integer = 1
        'Here we will define the intrface between the UI and the Data Table
        ElementConverter(conv_buf, m_structPressure_Ver13.min, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver13.max, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver13.alarm_lo, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver13.alarm_hi, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver13.hys, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver13.t_winter, data_direction, i, IsBigEndian)
        ElementConverter(conv_buf, m_structPressure_Ver13.t_summer, data_direction, i, IsBigEndian)
    End Sub

    ''' <summary>
    ''' Version 1 needs ten rows, one for each Preesure field; every other version needs seven.
    ''' Column 1 holds the values.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If (Table_Version = 1) Then
            m_intTableTotalRows = 10
        Else
            m_intTableTotalRows = 7
        End If
    End Sub
    ''' <summary>
    ''' SelectedLang is not used by any of the three paths.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        If (Table_Version = 1) Then
            UpdateDataGridVer1(dg_table)
        ElseIf (Table_Version = 2) Then
            UpdateDataGridVer2(dg_table)
        Else
            UpdateDataGridVer3(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Or evaluates every operand. Because this test comes before the Control_OP test, a
        ' Control_OP controller with ControllerVersionMajor of 8 or more takes this branch and
        ' shows raw values. This branch and the final Else write identical raw values.
        If (ControllerType = eModuleType.Control_AH Or ACType = AC2000Type.AC2000 Or ControllerVersionMajor >= 8) Then
            dg_table(0, 1) = m_structPressure.t_winter
            dg_table(1, 1) = m_structPressure.max
            dg_table(2, 1) = m_structPressure.t_summer
            dg_table(3, 1) = m_structPressure.min
            dg_table(4, 1) = m_structPressure.alarm_lo
            dg_table(5, 1) = m_structPressure.alarm_hi
            dg_table(9, 1) = m_structPressure.hys
        ElseIf (ControllerType = eModuleType.Control_OP) Then
            ' Only here are values converted for display: temperatures through TempToView, and
            ' pressures through PressureConvertHP with 1 as the second argument. UpdateStructVer1
            ' calls PressureConvertHP with 0 to turn grid values back into stored ones.
            dg_table(0, 1) = TempToView(m_structPressure.t_winter, False)
            dg_table(1, 1) = PressureConvertHP(m_structPressure.max, 1).ToString
            dg_table(2, 1) = TempToView(m_structPressure.t_summer, False)
            dg_table(3, 1) = PressureConvertHP(m_structPressure.min, 1)
            dg_table(4, 1) = PressureConvertHP(m_structPressure.alarm_lo, 1)
            dg_table(5, 1) = PressureConvertHP(m_structPressure.alarm_hi, 1)
            dg_table(9, 1) = PressureConvertHP(m_structPressure.hys, 1)
        Else
            dg_table(0, 1) = m_structPressure.t_winter
            dg_table(1, 1) = m_structPressure.max
            dg_table(2, 1) = m_structPressure.t_summer
            dg_table(3, 1) = m_structPressure.min
            dg_table(4, 1) = m_structPressure.alarm_lo
            dg_table(5, 1) = m_structPressure.alarm_hi
            dg_table(9, 1) = m_structPressure.hys
        End If
        ' open, close and delay are shown unconverted in every branch. hys sits after them, at row
        ' 9.
        dg_table(6, 1) = m_structPressure.open
        dg_table(7, 1) = m_structPressure.close
        dg_table(8, 1) = m_structPressure.delay
        ' Runs only after every row has been filled, so it sees the complete grid.
        UpdateHelpArray(dg_table)
    End Sub
    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        ' Same branching as version 1, but hys is at row 6, and rows 6 to 8 for open, close and
        ' delay do not exist.
        If (ControllerType = eModuleType.Control_AH Or ACType = AC2000Type.AC2000 Or ControllerVersionMajor >= 8) Then
            dg_table(0, 1) = m_structPressure_Ver9.t_winter
            dg_table(1, 1) = m_structPressure_Ver9.max
            dg_table(2, 1) = m_structPressure_Ver9.t_summer
            dg_table(3, 1) = m_structPressure_Ver9.min
            dg_table(4, 1) = m_structPressure_Ver9.alarm_lo
            dg_table(5, 1) = m_structPressure_Ver9.alarm_hi
            dg_table(6, 1) = m_structPressure_Ver9.hys
        ElseIf (ControllerType = eModuleType.Control_OP) Then
            dg_table(0, 1) = TempToView(m_structPressure_Ver9.t_winter, False)
            dg_table(1, 1) = PressureConvertHP(m_structPressure_Ver9.max, 1).ToString
            dg_table(2, 1) = TempToView(m_structPressure_Ver9.t_summer, False)
            dg_table(3, 1) = PressureConvertHP(m_structPressure_Ver9.min, 1)
            dg_table(4, 1) = PressureConvertHP(m_structPressure_Ver9.alarm_lo, 1)
            dg_table(5, 1) = PressureConvertHP(m_structPressure_Ver9.alarm_hi, 1)
            dg_table(6, 1) = PressureConvertHP(m_structPressure_Ver9.hys, 1)
        Else
            dg_table(0, 1) = m_structPressure_Ver9.t_winter
            dg_table(1, 1) = m_structPressure_Ver9.max
            dg_table(2, 1) = m_structPressure_Ver9.t_summer
            dg_table(3, 1) = m_structPressure_Ver9.min
            dg_table(4, 1) = m_structPressure_Ver9.alarm_lo
            dg_table(5, 1) = m_structPressure_Ver9.alarm_hi
            dg_table(6, 1) = m_structPressure_Ver9.hys
        End If

        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' No controller-type branching here. Temperatures are shown raw, and each Byte pressure value
    ''' is passed through PressureConvert_NEW_FOR_AC2000.
    ''' </summary>
    Private Sub UpdateDataGridVer3(ByRef dg_table As datagridTable)
        dg_table(0, 1) = m_structPressure_Ver13.t_winter
        dg_table(1, 1) = PressureConvert_NEW_FOR_AC2000((m_structPressure_Ver13.max)).ToString
        dg_table(2, 1) = m_structPressure_Ver13.t_summer
        dg_table(3, 1) = PressureConvert_NEW_FOR_AC2000((m_structPressure_Ver13.min))
        dg_table(4, 1) = PressureConvert_NEW_FOR_AC2000((m_structPressure_Ver13.alarm_lo))
        dg_table(5, 1) = PressureConvert_NEW_FOR_AC2000((m_structPressure_Ver13.alarm_hi))
        dg_table(6, 1) = PressureConvert_NEW_FOR_AC2000((m_structPressure_Ver13.hys))

        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' AbortTransmit is never assigned on any path, so the caller's value is left unchanged.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If (Table_Version = 1) Then
            UpdateStructVer1(dg_table)
        ElseIf (Table_Version = 2) Then
            UpdateStructVer2(dg_table)
        Else
            UpdateStructVer3(dg_table)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        ' Control_OP is tested first here, whereas UpdateDataGridVer1 tests it second. A
        ' Control_OP controller with ControllerVersionMajor of 8 or more is therefore converted on
        ' the way in but shown raw on the way out.
        If (ControllerType = eModuleType.Control_OP) Then
            m_structPressure.t_winter = TempToTransmit(dg_table(0, 1))
            m_structPressure.max = PressureConvertHP(dg_table(1, 1), 0)
            m_structPressure.t_summer = TempToTransmit(dg_table(2, 1))
            m_structPressure.min = PressureConvertHP(dg_table(3, 1), 0)
            m_structPressure.alarm_lo = PressureConvertHP(dg_table(4, 1), 0)
            m_structPressure.alarm_hi = PressureConvertHP(dg_table(5, 1), 0)
            m_structPressure.hys = PressureConvertHP(dg_table(9, 1), 0)
        ElseIf (ControllerType = eModuleType.Control_AH Or ACType = AC2000Type.AC2000 Or ControllerVersionMajor >= 8) Then
            m_structPressure.t_winter = dg_table(0, 1)
            ' CSng produces a Single, which is then narrowed into an Int16 field. That conversion
            ' rounds half to even, so a grid value of 2.5 stores 2 and 3.5 stores 4.
            m_structPressure.max = CSng(dg_table(1, 1))
            m_structPressure.t_summer = dg_table(2, 1)
            m_structPressure.min = CSng(dg_table(3, 1))
            m_structPressure.alarm_lo = CSng(dg_table(4, 1))
            m_structPressure.alarm_hi = CSng(dg_table(5, 1))
            m_structPressure.hys = CSng(dg_table(9, 1))
        Else
            m_structPressure.t_winter = dg_table(0, 1)
            m_structPressure.max = CSng(dg_table(1, 1))
            m_structPressure.t_summer = dg_table(2, 1)
            m_structPressure.min = CSng(dg_table(3, 1))
            m_structPressure.alarm_lo = CSng(dg_table(4, 1))
            m_structPressure.alarm_hi = CSng(dg_table(5, 1))
            m_structPressure.hys = CSng(dg_table(9, 1))
        End If
        ' These are Byte fields, so a grid value must fit 0 to 255. GetMinMaxValue1 limits rows 6
        ' and 7 to 1 to 99, and row 8 to 0 to 99.
        m_structPressure.open = dg_table(6, 1)
        m_structPressure.close = dg_table(7, 1)
        m_structPressure.delay = dg_table(8, 1)
    End Sub
    ''' <summary>
    ''' Unlike version 1, every branch passes temperatures through TempToTransmit, while
    ''' UpdateDataGridVer2 applies TempToView only for Control_OP.
    ''' </summary>
    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable)
        If (ControllerType = eModuleType.Control_OP) Then
            m_structPressure_Ver9.t_winter = TempToTransmit(dg_table(0, 1))
            m_structPressure_Ver9.max = PressureConvertHP(dg_table(1, 1), 0)
            m_structPressure_Ver9.t_summer = TempToTransmit(dg_table(2, 1))
            m_structPressure_Ver9.min = PressureConvertHP(dg_table(3, 1), 0)
            m_structPressure_Ver9.alarm_lo = PressureConvertHP(dg_table(4, 1), 0)
            m_structPressure_Ver9.alarm_hi = PressureConvertHP(dg_table(5, 1), 0)
            m_structPressure_Ver9.hys = PressureConvertHP(dg_table(6, 1), 0)
        ElseIf (ControllerType = eModuleType.Control_AH Or ACType = AC2000Type.AC2000 Or ControllerVersionMajor >= 8) Then
            m_structPressure_Ver9.t_winter = TempToTransmit(dg_table(0, 1))
            m_structPressure_Ver9.max = CSng(dg_table(1, 1))
            m_structPressure_Ver9.t_summer = TempToTransmit(dg_table(2, 1))
            m_structPressure_Ver9.min = CSng(dg_table(3, 1))
            m_structPressure_Ver9.alarm_lo = CSng(dg_table(4, 1))
            m_structPressure_Ver9.alarm_hi = CSng(dg_table(5, 1))
            m_structPressure_Ver9.hys = CSng(dg_table(6, 1))
        Else
            m_structPressure_Ver9.t_winter = TempToTransmit(dg_table(0, 1))
            ' In this fallback branch each pressure goes through Pressure_Convert_Transmit_AC2000
            ' and then CShort, which rounds half to even. UpdateDataGridVer2's matching Else
            ' branch displays the stored values unconverted.
            m_structPressure_Ver9.max = CShort(Pressure_Convert_Transmit_AC2000(dg_table(1, 1)))
            m_structPressure_Ver9.t_summer = TempToTransmit(dg_table(2, 1))
            m_structPressure_Ver9.min = CShort(Pressure_Convert_Transmit_AC2000(dg_table(3, 1)))
            m_structPressure_Ver9.alarm_lo = CShort(Pressure_Convert_Transmit_AC2000(dg_table(4, 1)))
            m_structPressure_Ver9.alarm_hi = CShort(Pressure_Convert_Transmit_AC2000(dg_table(5, 1)))
            m_structPressure_Ver9.hys = CShort(Pressure_Convert_Transmit_AC2000(dg_table(6, 1)))
        End If
    End Sub
    'difss converting
    Private Sub UpdateStructVer3(ByVal dg_table As datagridTable)
            ' No controller-type branching. Each pressure is stored through
            ' PressureTransmit_NEW_FOR_AC2000 into a Byte field, and temperatures always go
            ' through TempToTransmit.
            m_structPressure_Ver13.t_winter = TempToTransmit(dg_table(0, 1))
            m_structPressure_Ver13.max = PressureTransmit_NEW_FOR_AC2000(dg_table(1, 1))
            m_structPressure_Ver13.t_summer = TempToTransmit(dg_table(2, 1))
            m_structPressure_Ver13.min = PressureTransmit_NEW_FOR_AC2000(dg_table(3, 1))
            m_structPressure_Ver13.alarm_lo = PressureTransmit_NEW_FOR_AC2000(dg_table(4, 1))
            m_structPressure_Ver13.alarm_hi = PressureTransmit_NEW_FOR_AC2000(dg_table(5, 1))
            m_structPressure_Ver13.hys = PressureTransmit_NEW_FOR_AC2000(dg_table(6, 1))
    End Sub

    ''' <summary>
    ''' Only versions 1 and 2 have limits; any other version returns Nothing. col_num, dt_table and
    ''' UserUnitSettings have no effect on either result.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        If (Table_Version = 1) Then
            Return GetMinMaxValue1(row_num, col_num, dt_table)
        ElseIf (Table_Version = 2) Then
            Return GetMinMaxValue2(row_num, col_num, dt_table)
        End If

        Return Nothing
    End Function


    Public Function GetMinMaxValue1(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable) As NumricMinMaxValueObject
        ' Resetting to 0, 0 and an empty message first means a row not listed below (for example
        ' row 10) comes back as a 0 to 0 range, not as limits left over from an earlier call.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case (row_num)
            Case 0
                'prepare strings for tooltip
                m_objNumricMinMaxValue.MinValue = ACTempToView(0.0, 0)
                m_objNumricMinMaxValue.MaxValue = ACTempToView(50.0, 0)

                If (SensorTemperatureLimit = 0) Then
                    m_objNumricMinMaxValue.MinValue = ACTempToView(0.0, 0)
                    m_objNumricMinMaxValue.MaxValue = ACTempToView(40.0, 0)
                End If
            Case 1, 3, 4, 5, 9
                ' The upper bound depends on the current PressureUnit, for example 124 for Pascal
                ' or 1.24 for mbar. A unit not listed here leaves the range at 0 to 0.
                Select Case PressureUnit
                    Case PressureUnits.mbar
                        m_objNumricMinMaxValue.MinValue = 0
                        m_objNumricMinMaxValue.MaxValue = 1.24
                    Case PressureUnits.InchWC
                        m_objNumricMinMaxValue.MinValue = 0
                        m_objNumricMinMaxValue.MaxValue = 0.5
                    Case PressureUnits.Pascal
                        m_objNumricMinMaxValue.MinValue = 0
                        m_objNumricMinMaxValue.MaxValue = 124
                    Case PressureUnits.CMWC
                        m_objNumricMinMaxValue.MinValue = 0
                        m_objNumricMinMaxValue.MaxValue = 1.27
                    Case PressureUnits.mmWC
                        m_objNumricMinMaxValue.MinValue = 0
                        m_objNumricMinMaxValue.MaxValue = 12.7
                End Select

            ' Summer temperature uses the same 0 to 50 or 0 to 40 bounds as row 0, but as plain
            ' numbers without ACTempToView.
            Case 2
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 50

                If (SensorTemperatureLimit = 0) Then
                    m_objNumricMinMaxValue.MinValue = 0
                    m_objNumricMinMaxValue.MaxValue = 40
                End If

            ' Rows 6 and 7 (open and close) start at 1, while row 8 (delay) may be 0. All three
            ' fit the Byte fields they are stored in.
            Case 6
                m_objNumricMinMaxValue.MinValue = 1
                m_objNumricMinMaxValue.MaxValue = 99
            Case 7
                m_objNumricMinMaxValue.MinValue = 1
                m_objNumricMinMaxValue.MaxValue = 99
            Case 8
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 99
        End Select

        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Same reset-then-select pattern as GetMinMaxValue1, but with no open, close or delay rows and
    ''' hys at row 6.
    ''' </summary>
    Public Function GetMinMaxValue2(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case (row_num)
            ' Unlike version 1, row 0 is given as plain numbers without ACTempToView.
            Case 0
                'prepare strings for tooltip
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 50

                If (SensorTemperatureLimit = 0) Then
                    m_objNumricMinMaxValue.MinValue = 0
                    m_objNumricMinMaxValue.MaxValue = 40
                End If
            ' Every pressure row gets a fixed 0 to 548 range whatever PressureUnit is set to.
            Case 1, 3, 4, 5, 6
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 548
            Case 2
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 50

                If (SensorTemperatureLimit = 0) Then
                    m_objNumricMinMaxValue.MinValue = 0
                    m_objNumricMinMaxValue.MaxValue = 40
                End If
        End Select

        Return m_objNumricMinMaxValue
    End Function
End Class
