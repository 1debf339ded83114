' Keeps one natural program table in a private structure and moves it between three forms: the
' byte buffer conv_buf through CopyData, an editable two-column grid through
' InsertDataToTableRows, and back into the structure through UpdateStruct. Table_Version 1, 2 and
' 66 use a layout with a single minimum curtain position. Every other version splits that value
' into from-day and to-day minimums, which adds one grid row and two buffer fields. GetMinMaxValue
' supplies the edit limits for each row, and most limits come from a paired row's current grid
' value so that linked settings stay in order.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class NaturalProgram
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Table Rows that are nedded to add to combobox control
    ''' </summary>
    Protected combo_rows As List(Of Object) = New List(Of Object)
    ''' <summary>
    ''' Declared next to combo_rows. None of the methods that follow read it or write it.
    ''' </summary>
    Protected Decimal_rows As List(Of Object) = New List(Of Object)

    ''' <summary>
    ''' Wraps the two sub-structures. The single instance m_structNaturalProgram is the state shared
    ''' by CopyData, grid filling and UpdateStruct.
    ''' </summary>
    Private Structure NATURAL_PROGRAM
        Dim NATURAL_CONDITIONS As Natural_Condition
        Dim NATURAL_OPERATIONS As Natural_Operation
    End Structure

    ''' <summary>
    ''' Temperature and wind values are Single, and day and time values are Short. From_Time and
    ''' To_Time hold whatever number FromTimeToNum produces, not a string.
    ''' </summary>
    Private Structure Natural_Condition
        Dim Low_Out_Temp_Target_Diff As Single
        Dim High_Out_Temp_Target_Diff As Single
        Dim Min_Wind_Speed_to_Enter As Single
        Dim Max_Wind_Speed_to_Exit As Single
        Dim Min_Speed_For_Tunnel_Temp As Single
        Dim From_Day As Short
        Dim To_Day As Short
        Dim From_Time As Short
        Dim To_Time As Short
    End Structure

    ''' <summary>
    ''' Position, step and effect fields are Byte, so UpdateStructOperation's CByte throws for any
    ''' grid value outside 0..255, which the Catch turns into an aborted transmit. The two day-split
    ''' minimums are used only when Table_Version is not 1, 2 or 66.
    ''' </summary>
    Private Structure Natural_Operation
        Dim Low_Temp_Target_Diff As Single
        Dim High_Temp_Target_Diff As Single
        Dim Stage_Delay As Short
        Dim Step_size As Byte
        Dim Min_Curtain_Position As Byte
        Dim From_Day_Min_Curtain_Position As Byte
        Dim To_Day_Min_Curtain_Position As Byte
        Dim Max_Curtain_Position As Byte
        Dim Wind_Rain_Effect As Byte
    End Structure

    ''' <summary>
    ''' Written by CopyData when data comes from the buffer and by UpdateStruct when it comes from
    ''' the grid. Read by CopyData when it goes to the buffer and by InsertDataToTableRows.
    ''' </summary>
    Private m_structNaturalProgram As NATURAL_PROGRAM

    Public Sub New()
        ' Command ID 224 is also passed to WriteErrorToFile when either UpdateStruct step fails,
        ' so logged errors identify this table.
        m_intTableCommandID = 224
        Me._ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' The version groups here must match those in SetRowsAndColsNum, InsertDataToTableRows,
    ''' UpdateStructOperation and GetMinMaxValue. If a version is added to one list but not the
    ''' others, the row counts, grid row indices and buffer layout disagree.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)

        Select Case Table_Version
            Case 1, 2, 66
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer3(data_direction)
        End Select

    End Sub

    ''' <summary>
    ''' The order of the calls fixes the field order in conv_buf, since each ElementConverterA call
    ''' handles the next element in turn. This layout carries 16 fields and only
    ''' Min_Curtain_Position for the minimum. Stage_Delay comes before Step_size here, the reverse
    ''' of their grid order.
    ''' </summary>
    Public Sub CopyDataVer1(data_direction As DataDirection)

        Dim version As Integer = 1

        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Low_Out_Temp_Target_Diff, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.High_Out_Temp_Target_Diff, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Min_Wind_Speed_to_Enter, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Max_Wind_Speed_to_Exit, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Min_Speed_For_Tunnel_Temp, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.From_Day, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.To_Day, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.From_Time, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.To_Time, data_direction, version)

        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Low_Temp_Target_Diff, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.High_Temp_Target_Diff, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Stage_Delay, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Step_size, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Min_Curtain_Position, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Max_Curtain_Position, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Wind_Rain_Effect, data_direction, version)

    End Sub

    ''' <summary>
    ''' Identical to CopyDataVer1 except that From_Day_Min_Curtain_Position and
    ''' To_Day_Min_Curtain_Position are inserted between Min_Curtain_Position and
    ''' Max_Curtain_Position. That gives 18 fields, and Min_Curtain_Position is still exchanged even
    ''' though these versions show no grid row for it.
    ''' </summary>
    Public Sub CopyDataVer3(data_direction As DataDirection)

        Dim version As Integer = 1

        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Low_Out_Temp_Target_Diff, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.High_Out_Temp_Target_Diff, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Min_Wind_Speed_to_Enter, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Max_Wind_Speed_to_Exit, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Min_Speed_For_Tunnel_Temp, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.From_Day, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.To_Day, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.From_Time, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.To_Time, data_direction, version)

        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Low_Temp_Target_Diff, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.High_Temp_Target_Diff, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Stage_Delay, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Step_size, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Min_Curtain_Position, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.From_Day_Min_Curtain_Position, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.To_Day_Min_Curtain_Position, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Max_Curtain_Position, data_direction, version)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Wind_Rain_Effect, data_direction, version)

    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Min, max and message are reset on every call, so any row name not matched below (the
        ' times and Wind_Rain_Effect, for example) gets limits of 0 to 0 and an empty message.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0

        m_objNumricMinMaxValue.Message = ""

        ' The row is picked by the name text in column 0, not by its index. This keeps the limits
        ' correct in both layouts even though row positions shift between versions.
        Select Case (CStr(dt_table.Rows(row_num).Item(0)))
            Case "NaturalProgram_NATURAL_CONDITIONS_From_Day"
                ' Memory version 22 and later allow From_Day down to -7, and older ones allow down
                ' to -2. The upper bound is the current To_Day value, so with To_Day at 30 the
                ' range is -7..30 or -2..30.
                If (m_intMemoryVersion >= 22) Then
                    m_objNumricMinMaxValue.MinValue = -7
                Else
                    m_objNumricMinMaxValue.MinValue = -2
                End If

                m_objNumricMinMaxValue.MaxValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_CONDITIONS_To_Day")

            Case "NaturalProgram_NATURAL_CONDITIONS_To_Day"
                m_objNumricMinMaxValue.MinValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_CONDITIONS_From_Day")
                m_objNumricMinMaxValue.MaxValue = 999

            Case "NaturalProgram_NATURAL_CONDITIONS_Low_Out_Temp_Target_Diff"
                m_objNumricMinMaxValue.MinValue = DiffToView(CSng(-38.9))
                ' Keeps the low threshold below the high one by a fixed step: 0.556 in Celsius,
                ' 1.0 otherwise. With High at 5.0 °C the largest allowed Low is 4.444. The outer
                ' bound of -38.9 is passed through DiffToView, so it is shown in the user's unit.
                m_objNumricMinMaxValue.MaxValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_CONDITIONS_High_Out_Temp_Target_Diff") - IIf(temp_unit = TempUnits.Celsius, 0.556, 1.0)

            Case "NaturalProgram_NATURAL_CONDITIONS_High_Out_Temp_Target_Diff"
                m_objNumricMinMaxValue.MaxValue = DiffToView(CSng(38.9))
                ' Mirror of the Low case: with Low at 2.0 °C, High must be at least 2.556. This
                ' check and the one above both read the other row's live grid value, so editing
                ' either row narrows the other's range.
                m_objNumricMinMaxValue.MinValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_CONDITIONS_Low_Out_Temp_Target_Diff") + IIf(temp_unit = TempUnits.Celsius, 0.556, 1.0)

            Case "NaturalProgram_NATURAL_CONDITIONS_Min_Wind_Speed_to_Enter"
                m_objNumricMinMaxValue.MinValue = 0
                ' These three wind rows form a chain: Min_Wind_Speed_to_Enter ≤
                ' Min_Speed_For_Tunnel_Temp ≤ Max_Wind_Speed_to_Exit ≤ WindSpeedValidation(50).
                ' Each limit reads the neighbouring row's current value.
                m_objNumricMinMaxValue.MaxValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_CONDITIONS_Min_Speed_For_Tunnel_Temp")

            Case "NaturalProgram_NATURAL_CONDITIONS_Max_Wind_Speed_to_Exit"
                m_objNumricMinMaxValue.MinValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_CONDITIONS_Min_Speed_For_Tunnel_Temp")
                m_objNumricMinMaxValue.MaxValue = WindSpeedValidation(50)


            Case "NaturalProgram_NATURAL_CONDITIONS_Min_Speed_For_Tunnel_Temp"
                m_objNumricMinMaxValue.MinValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_CONDITIONS_Min_Wind_Speed_to_Enter")
                m_objNumricMinMaxValue.MaxValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_CONDITIONS_Max_Wind_Speed_to_Exit")

            Case "NaturalProgram_NATURAL_OPERATIONS_Low_Temp_Target_Diff"
                ' Here the version check goes through MemoryVersion, while the From_Day case reads
                ' m_intMemoryVersion. Versions up to 21 allow a low bound of -5, and later ones
                ' allow -20, both converted by DiffToView.
                If (MemoryVersion <= 21) Then
                    m_objNumricMinMaxValue.MinValue = DiffToView(-5)
                Else
                    m_objNumricMinMaxValue.MinValue = DiffToView(-20)
                End If

                ' The gap between the low and high operation thresholds is 0.5 in Celsius and 0.9
                ' otherwise. With High at 3.0 °C the largest Low is 2.5.
                m_objNumricMinMaxValue.MaxValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_OPERATIONS_High_Temp_Target_Diff") - IIf(temp_unit = TempUnits.Celsius, 0.5, 0.9)

            Case "NaturalProgram_NATURAL_OPERATIONS_High_Temp_Target_Diff"
                m_objNumricMinMaxValue.MaxValue = DiffToView(20)
                m_objNumricMinMaxValue.MinValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_OPERATIONS_Low_Temp_Target_Diff") + IIf(temp_unit = TempUnits.Celsius, 0.5, 0.9)

            Case "NaturalProgram_NATURAL_OPERATIONS_Step_size"
                m_objNumricMinMaxValue.MinValue = 5
                m_objNumricMinMaxValue.MaxValue = 100
            Case "NaturalProgram_NATURAL_OPERATIONS_Stage_Delay"
                m_objNumricMinMaxValue.MinValue = 10
                m_objNumricMinMaxValue.MaxValue = 999
            Case "NaturalProgram_NATURAL_OPERATIONS_Min_Curtain_Position"

                m_objNumricMinMaxValue.MinValue = 0
                ' The upper bound is the live Max_Curtain_Position value. This case applies to the
                ' single-minimum layout of versions 1, 2 and 66.
                m_objNumricMinMaxValue.MaxValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_OPERATIONS_Max_Curtain_Position")
            Case "NaturalProgram_NATURAL_OPERATIONS_Max_Curtain_Position"
                ' The lower bound of Max_Curtain_Position follows the layout. Versions 1, 2 and 66
                ' compare it against Min_Curtain_Position, and other versions against
                ' To_Day_Min_Curtain_Position. This gives From_Day_Min ≤ To_Day_Min ≤ Max ≤ 100.
                Select Case Table_Version
                    Case 1, 2, 66
                        m_objNumricMinMaxValue.MinValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_OPERATIONS_Min_Curtain_Position")
                    Case Else
                        m_objNumricMinMaxValue.MinValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_OPERATIONS_To_Day_Min_Curtain_Position")
                End Select
                m_objNumricMinMaxValue.MaxValue = 100
            Case "NaturalProgram_NATURAL_OPERATIONS_From_Day_Min_Curtain_Position"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_OPERATIONS_To_Day_Min_Curtain_Position")

            Case "NaturalProgram_NATURAL_OPERATIONS_To_Day_Min_Curtain_Position"
                m_objNumricMinMaxValue.MaxValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_OPERATIONS_Max_Curtain_Position")
                m_objNumricMinMaxValue.MinValue = GetValueFromGridByName(dt_table, "NaturalProgram_NATURAL_OPERATIONS_From_Day_Min_Curtain_Position")

        End Select

        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Row totals per layout: 18 when only Min_Curtain_Position is shown, and 19 when the
        ' from-day and to-day minimums replace it. InsertDataToTableRows later overwrites this
        ' with the actual row count.
        m_intTableTotalColumns = 2
        Select Case Table_Version
            Case 1, 2, 66
                m_intTableTotalRows = 18
            Case Else
                m_intTableTotalRows = 19
        End Select


    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        ' Nothing is passed for the ByRef counters, so row_num and the other indices start at 0
        ' inside InsertDataToTableRows. The help array is updated only after every row exists.
        InsertDataToTableRows(dg_table, Nothing, Nothing, Nothing, Nothing)

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)

        With dg_table
            ' Two AddRow calls come before the first value, and two more come before
            ' Low_Temp_Target_Diff. Each section therefore has one row that gets no column-1 value
            ' here. Counting the AddRow calls gives 16 plus 2 or 3 for the curtain rows, that is
            ' 18 or 19, matching SetRowsAndColsNum.
            .AddRow()
            .AddRow()
            .Item(Increase(row_num), 1) = m_structNaturalProgram.NATURAL_CONDITIONS.From_Day

            .AddRow()
            .Item(Increase(row_num), 1) = m_structNaturalProgram.NATURAL_CONDITIONS.To_Day

            .AddRow()
            ' Times go through FromNumToTime for display. UpdateStructCondition reverses this with
            ' FromTimeToNum, so the two conversions must stay inverses.
            .Item(Increase(row_num), 1) = FromNumToTime(m_structNaturalProgram.NATURAL_CONDITIONS.From_Time)

            .AddRow()
            .Item(Increase(row_num), 1) = FromNumToTime(m_structNaturalProgram.NATURAL_CONDITIONS.To_Time)

            .AddRow()
            ' Temperature differences are shown through DiffToView and read back through
            ' DiffToTransmit. Wind speeds use the pair WindSpeedView and WindSpeedTransmit in the
            ' same way.
            .Item(Increase(row_num), 1) = DiffToView(m_structNaturalProgram.NATURAL_CONDITIONS.Low_Out_Temp_Target_Diff)

            .AddRow()
            .Item(Increase(row_num), 1) = DiffToView(m_structNaturalProgram.NATURAL_CONDITIONS.High_Out_Temp_Target_Diff)

            .AddRow()
            .Item(Increase(row_num), 1) = WindSpeedView(m_structNaturalProgram.NATURAL_CONDITIONS.Min_Wind_Speed_to_Enter)

            .AddRow()
            .Item(Increase(row_num), 1) = WindSpeedView(m_structNaturalProgram.NATURAL_CONDITIONS.Max_Wind_Speed_to_Exit)

            .AddRow()
            .Item(Increase(row_num), 1) = WindSpeedView(m_structNaturalProgram.NATURAL_CONDITIONS.Min_Speed_For_Tunnel_Temp)

            .AddRow()
            .AddRow()
            .Item(Increase(row_num), 1) = DiffToView(m_structNaturalProgram.NATURAL_OPERATIONS.Low_Temp_Target_Diff)

            .AddRow()
            .Item(Increase(row_num), 1) = DiffToView(m_structNaturalProgram.NATURAL_OPERATIONS.High_Temp_Target_Diff)

            .AddRow()
            ' Step_size is placed before Stage_Delay here. UpdateStructOperation reads rows 11 and
            ' 12 in that same order.
            .Item(Increase(row_num), 1) = m_structNaturalProgram.NATURAL_OPERATIONS.Step_size

            .AddRow()
            .Item(Increase(row_num), 1) = m_structNaturalProgram.NATURAL_OPERATIONS.Stage_Delay

            Select Case Table_Version
                Case 1, 2, 66
                    .AddRow()
                    .Item(Increase(row_num), 1) = m_structNaturalProgram.NATURAL_OPERATIONS.Min_Curtain_Position
                Case Else
                    .AddRow()
                    .Item(Increase(row_num), 1) = m_structNaturalProgram.NATURAL_OPERATIONS.From_Day_Min_Curtain_Position
                    .AddRow()
                    .Item(Increase(row_num), 1) = m_structNaturalProgram.NATURAL_OPERATIONS.To_Day_Min_Curtain_Position
            End Select

            .AddRow()
            .Item(Increase(row_num), 1) = m_structNaturalProgram.NATURAL_OPERATIONS.Max_Curtain_Position

            .AddRow()
            .Item(Increase(row_num), 1) = m_structNaturalProgram.NATURAL_OPERATIONS.Wind_Rain_Effect
        End With

        ' Setting the total from the real row count keeps later code consistent with the rows
        ' actually built, whichever version branch was taken.
        m_intTableTotalRows = dg_table.TheDataTable.Rows.Count
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Both steps always run. The second step only sets AbortTransmit to True and never clears
        ' it, so a failure in the conditions step still blocks transmission after the operations
        ' step succeeds.
        UpdateStructCondition(dg_table, AbortTransmit)
        UpdateStructOperation(dg_table, AbortTransmit)
    End Sub

    Protected Overridable Sub UpdateStructCondition(ByRef dg_table As datagridTable, ByRef AbortTransmit As Boolean)
        ' An exception is logged and AbortTransmit is set, so the partly updated structure is
        ' not sent. Conditions and operations are updated in separate calls.
        Try

            ' Conditions are read by fixed row indices 0..8 in column 1, in the same order
            ' InsertDataToTableRows wrote them. Moving a grid row means changing these indices as
            ' well.
            m_structNaturalProgram.NATURAL_CONDITIONS.From_Day = CShort(dg_table(0, 1))
            m_structNaturalProgram.NATURAL_CONDITIONS.To_Day = CShort(dg_table(1, 1))
            m_structNaturalProgram.NATURAL_CONDITIONS.From_Time = FromTimeToNum(CStr(dg_table(2, 1)))
            m_structNaturalProgram.NATURAL_CONDITIONS.To_Time = FromTimeToNum(CStr(dg_table(3, 1)))
            m_structNaturalProgram.NATURAL_CONDITIONS.Low_Out_Temp_Target_Diff = DiffToTransmit(CSng(dg_table(4, 1)))
            m_structNaturalProgram.NATURAL_CONDITIONS.High_Out_Temp_Target_Diff = DiffToTransmit(CSng(dg_table(5, 1)))
            m_structNaturalProgram.NATURAL_CONDITIONS.Min_Wind_Speed_to_Enter = WindSpeedTransmit(CSng(dg_table(6, 1)))
            m_structNaturalProgram.NATURAL_CONDITIONS.Max_Wind_Speed_to_Exit = WindSpeedTransmit(CSng(dg_table(7, 1)))
            m_structNaturalProgram.NATURAL_CONDITIONS.Min_Speed_For_Tunnel_Temp = WindSpeedTransmit(CSng(dg_table(8, 1)))
        Catch ex As Exception
            WriteErrorToFile("NaturalProgram", "UpdateStructCondition", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
            AbortTransmit = True
        End Try

    End Sub

    ''' <summary>
    ''' Like the conditions step, an exception leaves any fields assigned before it already changed,
    ''' logs the error under command 224, and sets AbortTransmit.
    ''' </summary>
    Protected Overridable Sub UpdateStructOperation(ByRef dg_table As datagridTable, ByRef AbortTransmit As Boolean)
        Try

            ' Rows 9..12 are the same for every version. After them, the rows are read by version:
            ' versions 1, 2 and 66 take Min, Max and Wind_Rain from rows 13..15, and other
            ' versions take From_Day_Min, To_Day_Min, Max and Wind_Rain from rows 13..16.
            m_structNaturalProgram.NATURAL_OPERATIONS.Low_Temp_Target_Diff = DiffToTransmit(CSng(dg_table(9, 1)))
            m_structNaturalProgram.NATURAL_OPERATIONS.High_Temp_Target_Diff = DiffToTransmit(CSng(dg_table(10, 1)))
            m_structNaturalProgram.NATURAL_OPERATIONS.Step_size = CByte(dg_table(11, 1))
            m_structNaturalProgram.NATURAL_OPERATIONS.Stage_Delay = CShort(dg_table(12, 1))
            Select Case Table_Version
                Case 1, 2, 66
                    ' In this layout the day-split minimums are left unchanged, and in the other
                    ' layout Min_Curtain_Position is left unchanged. Whatever value the untouched
                    ' fields already hold is still written out by CopyData.
                    m_structNaturalProgram.NATURAL_OPERATIONS.Min_Curtain_Position = CByte(dg_table(13, 1))
                    m_structNaturalProgram.NATURAL_OPERATIONS.Max_Curtain_Position = CByte(dg_table(14, 1))
                    m_structNaturalProgram.NATURAL_OPERATIONS.Wind_Rain_Effect = CByte(dg_table(15, 1))
                Case Else
                    m_structNaturalProgram.NATURAL_OPERATIONS.From_Day_Min_Curtain_Position = CByte(dg_table(13, 1))
                    m_structNaturalProgram.NATURAL_OPERATIONS.To_Day_Min_Curtain_Position = CByte(dg_table(14, 1))
                    m_structNaturalProgram.NATURAL_OPERATIONS.Max_Curtain_Position = CByte(dg_table(15, 1))
                    m_structNaturalProgram.NATURAL_OPERATIONS.Wind_Rain_Effect = CByte(dg_table(16, 1))
            End Select

        Catch ex As Exception
            WriteErrorToFile("NaturalProgram", "UpdateStructOperation", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
            AbortTransmit = True
        End Try

    End Sub

End Class
