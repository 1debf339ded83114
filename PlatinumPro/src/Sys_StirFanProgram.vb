' Keeps one heater program, one minimum-vent program and three sensor programs in private
' structures, and moves them between conv_buf, a two-column name/value grid, and back. CopyData
' passes every field to ElementConverterA in a fixed order, so that order is the buffer layout.
' ConvertDataFromStructureToDataTable lays the editable fields out as rows, and UpdateStruct reads
' them back by row name. GetMinMaxValue and CheckValidation bound and adjust single edits, and
' both rely on each ToLvl row following its FromLvl row and each max-speed row following its
' min-speed row. The constructor must run first, because it allocates the per-sensor two-element
' arrays that the other methods index.
Imports System.Math
Imports DalnoMex.Utilities
Public Class Sys_StirFanProgram
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One of the three sensor-driven programs. DiffBetweenSensorNumber is an array, so a fresh
    ''' structure holds Nothing there until Initialize allocates it.
    ''' </summary>
    Private Structure SensorProgram
        ''' <summary>
        ''' IDs in all three structures go through CopyData only. No grid row shows them and
        ''' UpdateStruct never assigns them, so they keep whatever the buffer last supplied.
        ''' </summary>
        Dim ID As Byte ' Program ID 1-3
        Dim TempDiffToOperate As Single
        Dim DiffBetweenSensorNumber As Byte()
        Dim CycleOnTime As Short
        Dim CycleOffTime As Short
        Dim FromLevel, ToLevel As Byte
        Dim FromTime As Short
        Dim ToTime As Short
        Dim StopDuringFanOperation As Byte
        ''' <summary>
        ''' VarStirFan is moved by CopyData but has no grid row, so edits in the grid never change
        ''' it.
        ''' </summary>
        Dim VarStirFan As Byte
        Dim MinStirFanSpeed As Byte
        Dim MaxStirFanSpeed As Byte
        ''' <summary>
        ''' ReDim with upper bound 1 gives exactly two elements, indexes 0 and 1, which matches the
        ''' two sensor-number slots used by CopyData and by the grid.
        ''' </summary>
        Sub Initialize()
            ReDim DiffBetweenSensorNumber(1)
        End Sub

    End Structure

    ''' <summary>
    ''' The single heater program, shown under the "A" row names. FromTime and ToTime are time
    ''' numbers that the grid shows as text.
    ''' </summary>
    Private Structure HeaterProgram
        Dim ID As Byte
        Dim DiffBelowTargetToOperate As Single
        Dim CycleOnTime As Short
        Dim CycleOffTime As Short
        Dim FromLevel, ToLevel As Byte
        Dim FromTime As Short
        Dim ToTime As Short
        Dim StopDuringFanOperation As Byte
    End Structure

    ''' <summary>
    ''' The minimum-vent program, shown under the "B" row names. DelayForOperation and
    ''' TimeForOperation appear as plain numbers, while FromTime and ToTime go through the time
    ''' conversion.
    ''' </summary>
    Private Structure MinVentProgram
        Dim ID As Byte
        Dim OperateAfterEndOfCycle As Byte
        Dim DelayForOperation, TimeForOperation As Short
        Dim FromLevel, ToLevel As Byte
        Dim FromTime, ToTime As Short
    End Structure

    Dim ARRAY_SIZE As Short = 4
    Dim m_structHeaterPropgram As HeaterProgram ' 1 structs
    Dim m_structMinVentPropgram As MinVentProgram ' 1 structs
    ''' <summary>
    ''' Upper bound 2 gives three sensor programs, indexes 0 to 2. Every loop in the class runs over
    ''' Length, so this size must match the three letters below.
    ''' </summary>
    Dim m_structSensorPropgram(2) As SensorProgram ' 3 structs
    Dim m_strListHeaterProgramParamString As New List(Of String)
    Dim m_strListMinVentProgramParamString As New List(Of String)
    Dim m_strListSensorProgramParamString As New List(Of String)
    ''' <summary>
    ''' Maps a sensor program index to its row-name segment: 0 to "C", 1 to "D", 2 to "E". Sensor
    ''' program 1's rows are therefore named like "Sys_StirFanProgram_D_CycleOnTime". A fourth
    ''' program would need a fourth letter, or indexing this array throws.
    ''' </summary>
    Dim m_strArraySensorProgramHeaderLetters() As String = {"C", "D", "E"}

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 164
        ' Structures in an array start with their array fields set to Nothing. Without this loop,
        ' the first access to DiffBetweenSensorNumber(0) in CopyData or in the grid would throw a
        ' NullReferenceException.
        For i As Integer = 0 To m_structSensorPropgram.Length - 1
            m_structSensorPropgram(i).Initialize()
        Next
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Passes each field, with data_direction and the shared running index, to ElementConverterA.
    ''' Every block has the same shape: ten Byte elements, six Short elements and two Single
    ''' elements, which is 18 calls per block and 90 for the five blocks. The byteVar, shortVar and
    ''' singleVar calls fill slots that no structure field keeps, so inserting, removing or
    ''' reordering any call shifts every later field.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        Dim byteVar As Byte
        Dim shortVar As Short
        Dim singleVar As Single

        ' The heater block's ten bytes are ID, FromLevel, ToLevel, six spare bytes, then
        ' StopDuringFanOperation. Its shorts are the four times plus two spare shorts, and its
        ' singles are DiffBelowTargetToOperate followed by one spare single.
        ElementConverterA(conv_buf, m_structHeaterPropgram.ID, data_direction, index)
        ElementConverterA(conv_buf, m_structHeaterPropgram.FromLevel, data_direction, index)
        ElementConverterA(conv_buf, m_structHeaterPropgram.ToLevel, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, m_structHeaterPropgram.StopDuringFanOperation, data_direction, index)
        ElementConverterA(conv_buf, m_structHeaterPropgram.CycleOnTime, data_direction, index)
        ElementConverterA(conv_buf, m_structHeaterPropgram.CycleOffTime, data_direction, index)
        ElementConverterA(conv_buf, m_structHeaterPropgram.FromTime, data_direction, index)
        ElementConverterA(conv_buf, m_structHeaterPropgram.ToTime, data_direction, index)
        ElementConverterA(conv_buf, shortVar, data_direction, index)
        ElementConverterA(conv_buf, shortVar, data_direction, index)
        ElementConverterA(conv_buf, m_structHeaterPropgram.DiffBelowTargetToOperate, data_direction, index)
        ElementConverterA(conv_buf, singleVar, data_direction, index)

        ' In the minimum-vent block, OperateAfterEndOfCycle is the fourth byte. The two spare
        ' shorts come before the times here, unlike the heater block, and both singles are spare.
        ElementConverterA(conv_buf, m_structMinVentPropgram.ID, data_direction, index)
        ElementConverterA(conv_buf, m_structMinVentPropgram.FromLevel, data_direction, index)
        ElementConverterA(conv_buf, m_structMinVentPropgram.ToLevel, data_direction, index)
        ElementConverterA(conv_buf, m_structMinVentPropgram.OperateAfterEndOfCycle, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, byteVar, data_direction, index)
        ElementConverterA(conv_buf, shortVar, data_direction, index)
        ElementConverterA(conv_buf, shortVar, data_direction, index)
        ElementConverterA(conv_buf, m_structMinVentPropgram.FromTime, data_direction, index)
        ElementConverterA(conv_buf, m_structMinVentPropgram.ToTime, data_direction, index)
        ElementConverterA(conv_buf, m_structMinVentPropgram.DelayForOperation, data_direction, index)
        ElementConverterA(conv_buf, m_structMinVentPropgram.TimeForOperation, data_direction, index)
        ElementConverterA(conv_buf, singleVar, data_direction, index)
        ElementConverterA(conv_buf, singleVar, data_direction, index)

        ' The sensor blocks follow in index order 0 to 2. Each starts with ID, FromLevel, ToLevel
        ' and one spare byte, then the two sensor numbers, the three speed bytes and
        ' StopDuringFanOperation.
        For i As Integer = 0 To m_structSensorPropgram.Length - 1
            ElementConverterA(conv_buf, m_structSensorPropgram(i).ID, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).FromLevel, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).ToLevel, data_direction, index)
            ElementConverterA(conv_buf, byteVar, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).DiffBetweenSensorNumber(0), data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).DiffBetweenSensorNumber(1), data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).VarStirFan, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).MinStirFanSpeed, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).MaxStirFanSpeed, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).StopDuringFanOperation, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).CycleOnTime, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).CycleOffTime, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).FromTime, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).ToTime, data_direction, index)
            ElementConverterA(conv_buf, shortVar, data_direction, index)
            ElementConverterA(conv_buf, shortVar, data_direction, index)
            ' In a sensor block the spare single comes first and TempDiffToOperate is the last
            ' element, the reverse of the heater block's order.
            ElementConverterA(conv_buf, singleVar, data_direction, index)
            ElementConverterA(conv_buf, m_structSensorPropgram(i).TempDiffToOperate, data_direction, index)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 holds the parameter name that UpdateStruct, GetMinMaxValue and CheckValidation
        ' read. Column 1 holds its value.
        m_intTableTotalColumns = 2
    End Sub

    ''' <summary>
    ''' Appends one row per editable field, putting the name in column 0 and the value in column 1
    ''' of the same row. That gives 8 heater, 7 minimum-vent and 3 × 12 sensor rows, 51 in all. The
    ''' names must match exactly the strings UpdateStruct looks up. Each FromLvl/ToLvl pair and
    ''' MinVarStirFanSpd/MaxVarStirFanSpd pair must stay adjacent, because the partner row is
    ''' reached at row_num ± 1.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim i As Integer = 0

        With dg_table

            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_A_DiffBelowTar"
            ' Difference values are shown through DiffToView, and UpdateStruct applies
            ' DiffToTransmit when reading them back. The two must stay paired for a value to
            ' survive a round trip.
            .Item(increase(i), 1) = DiffToView(m_structHeaterPropgram.DiffBelowTargetToOperate)
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_A_CycleOnTime"
            .Item(increase(i), 1) = m_structHeaterPropgram.CycleOnTime
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_A_CycleOffTime"
            .Item(increase(i), 1) = m_structHeaterPropgram.CycleOffTime
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_A_FromLvl"
            .Item(increase(i), 1) = m_structHeaterPropgram.FromLevel
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_A_ToLvl"
            .Item(increase(i), 1) = m_structHeaterPropgram.ToLevel
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_A_FromTime"
            ' Stored times are numbers turned into time text by FromNumToTime. UpdateStruct
            ' reverses this with FromTimeToNum before narrowing the result to Short.
            .Item(increase(i), 1) = FromNumToTime(CInt(m_structHeaterPropgram.FromTime))
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_A_ToTime"
            .Item(increase(i), 1) = FromNumToTime(CInt(m_structHeaterPropgram.ToTime))
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_A_StopDurFanOper"
            .Item(increase(i), 1) = m_structHeaterPropgram.StopDuringFanOperation

            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_B_OperAfterEndOfCycle"
            .Item(increase(i), 1) = m_structMinVentPropgram.OperateAfterEndOfCycle
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_B_DelForOperation"
            .Item(increase(i), 1) = m_structMinVentPropgram.DelayForOperation
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_B_TimeForOperation"
            .Item(increase(i), 1) = m_structMinVentPropgram.TimeForOperation
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_B_FromLvl"
            .Item(increase(i), 1) = m_structMinVentPropgram.FromLevel
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_B_ToLvl"
            .Item(increase(i), 1) = m_structMinVentPropgram.ToLevel
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_B_FromTime"
            .Item(increase(i), 1) = FromNumToTime(CInt(m_structMinVentPropgram.FromTime))
            .AddRow()
            .Item(i, 0) = "Sys_StirFanProgram_B_ToTime"
            .Item(increase(i), 1) = FromNumToTime(CInt(m_structMinVentPropgram.ToTime))

            For sensorProgIndex As Integer = 0 To m_structSensorPropgram.Length - 1

                .AddRow()
                ' Sensor row names insert this index's letter, so index 2 yields
                ' "Sys_StirFanProgram_E_TempDiffToOper".
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_TempDiffToOper"
                .Item(increase(i), 1) = DiffToView(m_structSensorPropgram(sensorProgIndex).TempDiffToOperate)

                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_DiffBetweenSensorNumber"
                ' The two sensor numbers are shown as raw bytes, unlike the difference row above
                ' them, which goes through DiffToView.
                .Item(increase(i), 1) = m_structSensorPropgram(sensorProgIndex).DiffBetweenSensorNumber(0)
                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_DiffBetweenSensorNumber2"
                .Item(increase(i), 1) = m_structSensorPropgram(sensorProgIndex).DiffBetweenSensorNumber(1)
                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_CycleOnTime"
                .Item(increase(i), 1) = m_structSensorPropgram(sensorProgIndex).CycleOnTime
                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_CycleOffTime"
                .Item(increase(i), 1) = m_structSensorPropgram(sensorProgIndex).CycleOffTime
                .AddRow()

                ' FromLvl and ToLvl are written back to back, as are MinVarStirFanSpd and
                ' MaxVarStirFanSpd below, so the row numbers in each pair differ by exactly one.
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_FromLvl"
                .Item(increase(i), 1) = m_structSensorPropgram(sensorProgIndex).FromLevel
                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_ToLvl"
                .Item(increase(i), 1) = m_structSensorPropgram(sensorProgIndex).ToLevel
                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_FromTime"
                .Item(increase(i), 1) = FromNumToTime(CInt(m_structSensorPropgram(sensorProgIndex).FromTime))
                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_ToTime"
                .Item(increase(i), 1) = FromNumToTime(CInt(m_structSensorPropgram(sensorProgIndex).ToTime))
                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_StopDurFanOper"
                .Item(increase(i), 1) = m_structSensorPropgram(sensorProgIndex).StopDuringFanOperation
                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_MinVarStirFanSpd"
                .Item(increase(i), 1) = m_structSensorPropgram(sensorProgIndex).MinStirFanSpeed
                .AddRow()
                .Item(i, 0) = "Sys_StirFanProgram_" & m_strArraySensorProgramHeaderLetters(sensorProgIndex) & "_MaxVarStirFanSpd"
                .Item(increase(i), 1) = m_structSensorPropgram(sensorProgIndex).MaxStirFanSpeed

            Next
        End With

        ' Records how many rows were built, 51 with the current layout, as the table's row count.
        m_intTableTotalRows = i
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Looks up each field by its row name and narrows the value with CType. A value outside the
    ''' target type's range, such as 300 for a Byte, makes CType throw an OverflowException. Only
    ''' fields that have rows are assigned, so the IDs and VarStirFan keep the values last set by
    ''' CopyData.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' With on a structure field edits the field in place, because m_structHeaterPropgram is a
        ' variable and not a copy returned by a property.
        With m_structHeaterPropgram
            .DiffBelowTargetToOperate = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_A_DiffBelowTar"), Single))
            .CycleOnTime = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_A_CycleOnTime"), Short)
            .CycleOffTime = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_A_CycleOffTime"), Short)
            .FromLevel = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_A_FromLvl"), Byte)
            .ToLevel = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_A_ToLvl"), Byte)
            .FromTime = CType(FromTimeToNum(CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_A_FromTime"), String)), Short)
            .ToTime = CType(FromTimeToNum(CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_A_ToTime"), String)), Short)
            .StopDuringFanOperation = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_A_StopDurFanOper"), Byte)
        End With

        With m_structMinVentPropgram
            .OperateAfterEndOfCycle = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_B_OperAfterEndOfCycle"), Byte)
            .DelayForOperation = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_B_DelForOperation"), Short)
            .TimeForOperation = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_B_TimeForOperation"), Short)
            .FromLevel = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_B_FromLvl"), Byte)
            .ToLevel = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_B_ToLvl"), Byte)
            .FromTime = CType(FromTimeToNum(CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_B_FromTime"), String)), Short)
            .ToTime = CType(FromTimeToNum(CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_B_ToTime"), String)), Short)
        End With

        For sensorProgIndex As Integer = 0 To m_structSensorPropgram.Length - 1
            ' Every template name contains "_C_" exactly once, and it is replaced with this
            ' index's letter. For index 0 the replacement is "_C_" itself, so the name is
            ' unchanged.
            With m_structSensorPropgram(sensorProgIndex)
                '-----------------------------------------------------------------------------------------------------------
                .TempDiffToOperate = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_TempDiffToOper".Replace("_C_", _
                      String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Single))
                .DiffBetweenSensorNumber(0) = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_DiffBetweenSensorNumber".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Byte)
                .DiffBetweenSensorNumber(1) = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_DiffBetweenSensorNumber2".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Byte)
                '-----------------------------------------------------------------------------------------------------------
                .CycleOnTime = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_CycleOnTime".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Short)
                .CycleOffTime = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_CycleOffTime".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Short)
                '-----------------------------------------------------------------------------------------------------------
                .FromLevel = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_FromLvl".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Byte)
                .ToLevel = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_ToLvl".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Byte)
                .FromTime = CType(FromTimeToNum(CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_FromTime".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), String)), Short)
                .ToTime = CType(FromTimeToNum(CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_ToTime".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), String)), Short)
                '-----------------------------------------------------------------------------------------------------------
                .StopDuringFanOperation = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_StopDurFanOper".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Byte)
                .MinStirFanSpeed = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_MinVarStirFanSpd".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Byte)
                .MaxStirFanSpeed = CType(GetValueFromGridByName(dg_table, "Sys_StirFanProgram_C_MaxVarStirFanSpd".Replace("_C_", _
                       String.Format("_{0}_", m_strArraySensorProgramHeaderLetters(sensorProgIndex)))), Byte)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Picks bounds for the edited row by testing its name for substrings; the first matching test
    ''' wins, and rows that match none get 0 and 0. For ToLvl and MaxVarStirFanSpd, the minimum is
    ''' the value in the row above, which the grid layout makes the matching FromLvl or
    ''' MinVarStirFanSpd. For example, with FromLvl at 5 the ToLvl range is 5 to 30.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        Dim objMaxValue As Object = 0
        Dim objMinValue As Object = 0
        ' The shared result object is reset on every call so that bounds from an earlier row never
        ' carry over. Every caller receives this same instance.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Dim _paramTitle As String = CStr(dt_table(row_num).Item(0)) 'Parameter Title 
        ' A ToLvl row is never the first row of the grid, so row_num - 1 always points to a real
        ' row.
        If _paramTitle.Contains("ToLvl") Then
            objMinValue = dt_table(row_num - 1).Item(1)
            objMaxValue = 30

        ElseIf _paramTitle.Contains("TempDiffToOper") Then
            ' The stored limits are passed through DiffToView, so the bounds are in the same units
            ' the grid displays.
            objMaxValue = DiffToView(+20)
            objMinValue = DiffToView(0)
        ElseIf _paramTitle.Contains("DiffBelowTar") Then
            objMaxValue = DiffToView(+20)
            objMinValue = DiffToView(-20)
        ElseIf _paramTitle.Contains("DiffBetweenSensor") Then
            ' Both "DiffBetweenSensorNumber" and "DiffBetweenSensorNumber2" contain this text, so
            ' both sensor-number rows get these same bounds.
            objMaxValue = DiffToView(+20)
            objMinValue = DiffToView(0)
        ElseIf _paramTitle.Contains("MaxVarStirFanSpd") Then
            objMinValue = dt_table(row_num - 1).Item(1)
            objMaxValue = 100
        End If

        ' Both bounds are returned as strings, including the plain 30 and 100 limits and minimums
        ' copied from the row above.
        m_objNumricMinMaxValue.MaxValue = CStr(objMaxValue)
        m_objNumricMinMaxValue.MinValue = CStr(objMinValue)

        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Applies one edit to a copy of the pre-change table and to help_array together. When a new
    ''' FromLvl or MinVarStirFanSpd exceeds the value in the next row, that partner is raised to
    ''' match. For example, FromLvl 12 against ToLvl 10 sets both to 12, while FromLvl 10 against
    ''' ToLvl 10 changes only FromLvl. ErrorCode stays NoError on every path. Non-numeric text makes
    ''' CDbl throw an InvalidCastException.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        ' Working on a copy leaves TableDataBeforeChange holding its pre-edit values. All changes
        ' appear in CheckValidationChanges instead.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""

        Dim _paramTitle As String = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)) 'Parameter Title 

        ' FromLvl is never the last row, and MinVarStirFanSpd is always followed by
        ' MaxVarStirFanSpd, so row_num + 1 exists in both branches.
        If _paramTitle.Contains("FromLvl") Then

            'Keep the ToLvl value not below the new FromLvl value
            If (CDbl(value) > CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num))) Then
                ' The partner row is raised in both the table copy and help_array so that the two
                ' stay consistent.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = value

                help_array(row_num + 1, col_num) = value

            End If
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value


        ElseIf _paramTitle.Contains("MinVarStirFanSpd") Then

            'Keep the max speed value not below the new min speed value
            If (CDbl(value) > CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num))) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = value

                help_array(row_num + 1, col_num) = value

            End If
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

        Else
            ' Every other row takes the value as entered; no range test is made here. Its bounds
            ' are only supplied through GetMinMaxValue.
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

        End If

        Return m_objCheckValidationResult
    End Function
#End Region

End Class
