' Holds one controller's system parameters and moves them between a conversion buffer, a
' two-column grid and a parameter structure. CopyData reads or writes every field through
' ElementConverterA in one fixed order. ConvertDataFromStructureToDataTable turns the structure
' into grid rows, translating stored relay codes into small list indices. UpdateStruct reverses
' that, rebuilds the device list and pushes several values to the base class. SMART_10 uses 26
' rows and other types 28, because two more relays are shown, so the row layout in
' SetRowsAndColsNum, PrepareMDT, both conversions and CheckValidation must stay in step.
Imports SolnoLio
Imports DalnoMex
Imports DeviceManager

Public Class ControlSystem
    Inherits cSmartTable

    ''' <summary>
    ''' Sets up the table before any data arrives: the parameter arrays are sized, the command ID is
    ''' fixed at 27, and the column header and send-to option are turned off.
    ''' </summary>
    Public Sub New()
        ' Without this call Relays, Curt_1 and Curt_2 are Nothing inside the structure, so
        ' Relays.Length in CopyData and every indexed access elsewhere would throw a
        ' NullReferenceException.
        m_structSystemParameters.initialize()
        ' The same ID is passed to WriteErrorToFile when PrepareMDT fails.
        m_intTableCommandID = 27
        _ShowColumnsHeader = False
        enable_send_to = False
    End Sub

    ''' <summary>
    ''' Single copy of the parameters shared by all methods: CopyData fills or empties it, the grid
    ''' methods read and write it, and UpdateStruct also derives the device list and base-class
    ''' values from it.
    ''' </summary>
    Dim m_structSystemParameters As structSystemParameters
    Dim m_dgt As datagridTable

#Region "Structure"

    ''' <summary>
    ''' Field order here is not the buffer order; only the call sequence in CopyData fixes that, and
    ''' it copies Var_Fan_By before Temp_Unit although they are declared the other way round.
    ''' </summary>
    Structure structSystemParameters

        ''' <summary>
        ''' Ten entries after initialize, index 0 to 9; each DeviceID.DeviceID holds a code whose
        ''' low byte picks the relay function and whose next byte is the type_array part set by
        ''' UpdateStruct.
        ''' </summary>
        Public Relays() As structIOAttribute
        ''' <summary>
        ''' Curt_1 and Curt_2 hold two values each; they appear on rows 20 to 23 (22 to 25 outside
        ''' SMART_10) and CheckValidation tests them against 0 and 999.
        ''' </summary>
        Public Curt_1() As Short
        Public Curt_2() As Short
        Public Sys_Clock As Clock_Struct
        Public Empty_House As Byte
        Public Allow_Natural As Byte
        Public Ana_Output1 As Short
        Public Ana_Output2 As Short
        Public Temp_Curve As Byte
        ''' <summary>
        ''' Copied in and out by CopyData but never placed on the grid, so it keeps whatever the
        ''' buffer last gave it.
        ''' </summary>
        Public Max_Relay_Number As Byte
        Public Temp3_In_Out As Byte
        Public Dig_In_2 As Byte
        Public Pot As Byte
        Public Cal_Steps As Byte
        ''' <summary>
        ''' Unit and BaudRate are shown on the grid, but UpdateStruct never reads their rows back,
        ''' so edits there do not reach the structure.
        ''' </summary>
        Public Unit As Byte
        Public BaudRate As Byte
        Public History_Res As Byte
        Public Tunnel_Fan As Byte
        Public Temp_Unit As Byte
        Public Var_Fan_By As Byte

        Public Sub initialize()
            ' VB upper bounds: 9 gives ten relays, 1 gives two values per curtain array.
            ReDim Relays(9), Curt_1(1), Curt_2(1)
        End Sub

    End Structure

    ''' <summary>
    ''' Four bytes in buffer order; only hour, minute and second appear on the grid, joined as one
    ''' HH:MM:SS text.
    ''' </summary>
    Structure Clock_Struct
        Public Hour As Byte
        Public Minute As Byte
        Public Second As Byte
        ''' <summary>
        ''' Copied with the clock by CopyData but never displayed or edited.
        ''' </summary>
        Public Dummy As Byte
    End Structure

#End Region

    ''' <summary>
    ''' Moves every parameter between conv_buf and the structure in the direction given by
    ''' data_direction; one sequence of ElementConverterA calls serves both directions, so the call
    ''' order is the buffer layout and must stay identical for reading and writing.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)

        ' Passed unchanged as the size argument of every ElementConverterA call below.
        Dim temp_size As Integer = 1
        ' Staging variable for each relay's code, because the converter is handed this local
        ' rather than the nested DeviceID field.
        Dim temp_num As Integer

        For i As Short = 0 To m_structSystemParameters.Relays.Length - 1
            ' Struct to grid: the relay's current code is loaded into temp_num before the
            ' converter runs.
            If data_direction = DataDirection.From_Struct_To_UC Then 'from struct to uc
                temp_num = m_structSystemParameters.Relays(i).DeviceID.DeviceID
            End If
            If data_direction = DataDirection.From_UC_To_Struct Then 'from uc to struct
                ' Relays are numbered from 1, so index 0 becomes IONumber 1 and index 9 becomes
                ' IONumber 10.
                m_structSystemParameters.Relays(i).IONumber = i + 1
            End If
            ElementConverterA(conv_buf, temp_num, data_direction, temp_size)
            If data_direction = DataDirection.From_UC_To_Struct Then 'from uc to struct
                ' Only after the converter has filled temp_num is the code written back into the
                ' relay.
                m_structSystemParameters.Relays(i).DeviceID.DeviceID = temp_num
            End If
        Next

        ' After the ten relay codes come the four curtain values, the four clock bytes and then
        ' the single-value settings, one call each.
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_1(0), data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_1(1), data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_2(0), data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_2(1), data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Hour, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Minute, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Second, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Dummy, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Empty_House, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Allow_Natural, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Ana_Output1, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Ana_Output2, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Temp_Curve, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Max_Relay_Number, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Temp3_In_Out, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Dig_In_2, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Pot, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Cal_Steps, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Unit, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.BaudRate, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.History_Res, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Tunnel_Fan, data_direction, temp_size)
        ' Var_Fan_By precedes Temp_Unit in the buffer, the reverse of their declaration order.
        ElementConverterA(conv_buf, m_structSystemParameters.Var_Fan_By, data_direction, temp_size)
        ElementConverterA(conv_buf, m_structSystemParameters.Temp_Unit, data_direction, temp_size)

    End Sub

    ''' <summary>
    ''' SMART_10 shows rows 0 to 25; other types show rows 0 to 27, the two extra rows carrying
    ''' Relays(8) and Relays(9).
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2

        If m_enumSmartType = SmartType.SMART_10 Then
            m_intTableTotalRows = 26
        Else
            m_intTableTotalRows = 28
        End If

    End Sub

    ''' <summary>
    ''' Fills column 1 row by row; relay codes and analog outputs become list indices, other fields
    ''' are shown as stored. Row numbers here must match those read in UpdateStruct and checked in
    ''' CheckValidation.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        ' Rows 0 to 4 are the same for every controller type.
        dg_table.AddData(m_structSystemParameters.Temp_Curve, 0, 1)
        dg_table.AddData(m_structSystemParameters.Var_Fan_By, 1, 1)
        dg_table.AddData(m_structSystemParameters.Temp3_In_Out, 2, 1)
        dg_table.AddData(m_structSystemParameters.Allow_Natural, 3, 1)
        dg_table.AddData(m_structSystemParameters.Tunnel_Fan, 4, 1)

        Dim value As Integer

        If m_enumSmartType = SmartType.SMART_10 Then

            ' Shifting by 0 changes nothing; And &HFF keeps only the low byte, dropping the
            ' type_array part that UpdateStruct adds as a multiple of 256. Codes 0, 1 and 3 become
            ' indices 0, 1 and 2; any code not listed is shown as it is.
            value = m_structSystemParameters.Relays(0).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 1
                    value = 1
                Case 3
                    value = 2
            End Select
            dg_table.AddData(value, 5, 1)

            ' Example: UpdateStruct stores index 2 as 1 * 256 + 3 = 259; 259 And &HFF is 3, which
            ' maps back to index 2. Codes 1 and 2 both give index 1.
            value = m_structSystemParameters.Relays(1).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 2
                    value = 1
                Case 3
                    value = 2
                Case 7
                    value = 4
                Case 10
                    value = 3
                Case 1
                    value = 1
            End Select
            dg_table.AddData(value, 6, 1)

            ' Index 2 is stored as 2 * 256 + 4 = 516, whose low byte 4 maps back to 2; code 9
            ' gives index 1.
            value = m_structSystemParameters.Relays(2).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 4
                    value = 2
                Case 9
                    value = 1
            End Select
            dg_table.AddData(value, 7, 1)

            ' Index 2 is stored as 3 * 256 + 4 = 772, low byte 4, so it shows as 2; codes 5 and 6
            ' both show as 1.
            value = m_structSystemParameters.Relays(3).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 5, 6
                    value = 1
                Case 4
                    value = 2
            End Select
            dg_table.AddData(value, 8, 1)

            ' Codes 1, 2, 3, 5 and 6 all display as index 1, 4 as 2 and 10 as 3; the code seen
            ' here may have been written by the row-8 step in UpdateStruct, which also sets
            ' Relays(5).
            value = m_structSystemParameters.Relays(5).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 4
                    value = 2
                Case 5, 6
                    value = 1
                Case 10
                    value = 3
                Case 1
                    value = 1
                Case 2
                    value = 1
                Case 3
                    value = 1
            End Select
            dg_table.AddData(value, 9, 1)

            ' Relays(4) and Relays(6) get no row of their own; Relays(7) follows, with code 8
            ' shown as index 1.
            value = m_structSystemParameters.Relays(7).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 8
                    value = 1
            End Select
            dg_table.AddData(value, 10, 1)

            ' Analog outputs are stored as codes too: for output 1, code 2 is index 1.
            value = m_structSystemParameters.Ana_Output1
            Select Case value
                Case 0
                    value = 0
                Case 2
                    value = 1
            End Select
            dg_table.AddData(value, 11, 1)

            ' For output 2, codes 0, 2 and 3 become indices 0, 1 and 2.
            value = m_structSystemParameters.Ana_Output2
            Select Case value
                Case 0
                    value = 0
                Case 2
                    value = 1
                Case 3
                    value = 2
            End Select
            dg_table.AddData(value, 12, 1)

            dg_table.AddData(m_structSystemParameters.Dig_In_2, 13, 1)
            dg_table.AddData(m_structSystemParameters.Pot, 14, 1)
            dg_table.AddData(m_structSystemParameters.Cal_Steps, 15, 1)
            dg_table.AddData(m_structSystemParameters.History_Res, 16, 1)
            ' Each part is padded to two digits, so hour 7, minute 5, second 9 give 07:05:09;
            ' UpdateStruct depends on this fixed eight-character layout when it splits the text.
            dg_table.AddData(String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Hour) + ":" +
                             String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Minute) + ":" +
                             String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Second), 17, 1)
            dg_table.AddData(m_structSystemParameters.Unit, 18, 1)
            ' The baud rate is shown as a text key made by appending the stored number, so
            ' BaudRate 2 gives SM_Baud_Rate2.
            dg_table.AddData("SM_Baud_Rate" & m_structSystemParameters.BaudRate, 19, 1)
            dg_table.AddData(m_structSystemParameters.Curt_1(0), 20, 1)
            dg_table.AddData(m_structSystemParameters.Curt_1(1), 21, 1)
            dg_table.AddData(m_structSystemParameters.Curt_2(0), 22, 1)
            dg_table.AddData(m_structSystemParameters.Curt_2(1), 23, 1)
            dg_table.AddData(m_structSystemParameters.Empty_House, 24, 1)
            dg_table.AddData(m_structSystemParameters.Temp_Unit, 25, 1)

        Else
            '-------------------------------------------------------------------------
            value = m_structSystemParameters.Relays(0).DeviceID.DeviceID >> 0 And &HFF
            ' Outside SMART_10, rows 5 to 9 decode as in the SMART_10 branch except that Relays(1)
            ' has no code 7 choice; rows 10 to 12 then carry Relays(7), (8) and (9), pushing every
            ' later row down by two.
            Select Case value
                Case 0
                    value = 0
                Case 1
                    value = 1
                Case 3
                    value = 2
            End Select
            dg_table.AddData(value, 5, 1)

            '-------------------------------------------------------------------------
            value = m_structSystemParameters.Relays(1).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 2
                    value = 1
                Case 3
                    value = 2
                Case 10
                    value = 3
                Case 1
                    value = 1
            End Select
            dg_table.AddData(value, 6, 1)

            '-------------------------------------------------------------------------
            value = m_structSystemParameters.Relays(2).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 4
                    value = 2
                Case 9
                    value = 1
            End Select
            dg_table.AddData(value, 7, 1)

            '-------------------------------------------------------------------------
            value = m_structSystemParameters.Relays(3).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 5, 6
                    value = 1
                Case 4
                    value = 2
            End Select
            dg_table.AddData(value, 8, 1)

            '-------------------------------------------------------------------------
            value = m_structSystemParameters.Relays(5).DeviceID.DeviceID >> 0 And &HFF
            Select Case value
                Case 0
                    value = 0
                Case 4
                    value = 2
                Case 5, 6
                    value = 1
                Case 10
                    value = 3
                Case 1
                    value = 1
                Case 2
                    value = 1
                Case 3
                    value = 1
            End Select
            dg_table.AddData(value, 9, 1)

            '-------------------------------------------------------------------------
            value = m_structSystemParameters.Relays(7).DeviceID.DeviceID >> 0 And &HFF
            ' Here Relays(7) is matched on 4, not 8: UpdateStruct stores choice 1 as 5 * 256 + 4 =
            ' 1284, whose low byte is 4.
            Select Case value
                Case 0
                    value = 0
                Case 4
                    value = 1
            End Select
            dg_table.AddData(value, 10, 1)

            '-------------------------------------------------------------------------
            value = m_structSystemParameters.Relays(8).DeviceID.DeviceID >> 0 And &HFF
            ' Choice 1 is stored as 6 * 256 + 4 = 1540, low byte 4, shown as 1; code 7 is shown as
            ' 2.
            Select Case value
                Case 0
                    value = 0
                Case 4
                    value = 1
                Case 7
                    value = 2
            End Select
            dg_table.AddData(value, 11, 1)

            '-------------------------------------------------------------------------
            value = m_structSystemParameters.Relays(9).DeviceID.DeviceID >> 0 And &HFF
            ' Code 8 on the last relay shows as 1.
            Select Case value
                Case 0
                    value = 0
                Case 8
                    value = 1
            End Select
            dg_table.AddData(value, 12, 1)

            '-------------------------------------------------------------------------
            value = m_structSystemParameters.Ana_Output1
            ' Analog outputs use the same mapping as on SMART_10 but sit on rows 13 and 14.
            Select Case value
                Case 0
                    value = 0
                Case 2
                    value = 1
            End Select
            dg_table.AddData(value, 13, 1)

            value = m_structSystemParameters.Ana_Output2
            Select Case value
                Case 0
                    value = 0
                Case 2
                    value = 1
                Case 3
                    value = 2
            End Select
            dg_table.AddData(value, 14, 1)

            dg_table.AddData(m_structSystemParameters.Dig_In_2, 15, 1)
            dg_table.AddData(m_structSystemParameters.Pot, 16, 1)
            dg_table.AddData(m_structSystemParameters.Cal_Steps, 17, 1)
            dg_table.AddData(m_structSystemParameters.History_Res, 18, 1)
            ' Same two-digit clock text, on row 19.
            dg_table.AddData(String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Hour) + ":" + _
                             String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Minute) + ":" + _
                             String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Second), 19, 1)
            dg_table.AddData(m_structSystemParameters.Unit, 20, 1)
            dg_table.AddData("SM_Baud_Rate" & m_structSystemParameters.BaudRate, 21, 1)
            dg_table.AddData(m_structSystemParameters.Curt_1(0), 22, 1)
            dg_table.AddData(m_structSystemParameters.Curt_1(1), 23, 1)
            dg_table.AddData(m_structSystemParameters.Curt_2(0), 24, 1)
            dg_table.AddData(m_structSystemParameters.Curt_2(1), 25, 1)
            dg_table.AddData(m_structSystemParameters.Empty_House, 26, 1)
            dg_table.AddData(m_structSystemParameters.Temp_Unit, 27, 1)

        End If

        ' Runs after every row is written, so it sees the finished grid; CheckValidation later
        ' reads help_array as the last accepted value of a cell.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Drops the grid rows meant for the other controller family: SMART_10 removes the field names
    ''' ending in Smart10D, other types remove the plain ones, so each keeps only its own variants.
    ''' Returns True once all removals finish.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        Try

            If m_enumSmartType = SmartType.SMART_10 Then
                RemoveRowMDTByFieldName("SystemTunnelSmart10D")
                RemoveRowMDTByFieldName("SystemRelay2Smart10D")
                RemoveRowMDTByFieldName("SystemRelay8Smart10D")
                RemoveRowMDTByFieldName("SystemRelay9Smart10D")
                RemoveRowMDTByFieldName("SystemRelay10Smart10D")
            Else
                RemoveRowMDTByFieldName("SystemTunnel")
                RemoveRowMDTByFieldName("SystemRelay2")
                RemoveRowMDTByFieldName("SystemRelay8")
            End If

            Return True

        Catch ex As Exception
            ' Any exception is logged with the table name, method, controller ID and command ID,
            ' and the caller gets False instead of the exception.
            WriteErrorToFile("System", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the edited grid back into the structure, turns each relay list index into a stored
    ''' code, rebuilds m_listDevices from the relays and finally copies several values into the base
    ''' class. It needs the same row layout as ConvertDataFromStructureToDataTable.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Cells are assigned straight to Byte fields, so their values must fit 0 to 255.
        m_structSystemParameters.Temp_Curve = dg_table(0, 1)
        m_structSystemParameters.Var_Fan_By = dg_table(1, 1)
        m_structSystemParameters.Temp3_In_Out = dg_table(2, 1)
        m_structSystemParameters.Allow_Natural = dg_table(3, 1)
        m_structSystemParameters.Tunnel_Fan = dg_table(4, 1)

        ' Every relay code is reset first, so a relay that no row below writes, such as Relays(8)
        ' and Relays(9) on SMART_10, ends up with code 0.
        For i As Short = 0 To m_structSystemParameters.Relays.Length - 1
            m_structSystemParameters.Relays(i).DeviceID.DeviceID = 0 'clear
        Next

        Dim type_array As Integer = 0
        Dim type_value As Integer

        If m_enumSmartType = SmartType.SMART_10 Then

            '-------------------------------------------------------------------------
            type_array = 0
            Select Case dg_table(5, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 1
                Case 2
                    type_value = 3
            End Select
            ' Each code is type_array * 256 + type_value; with both below 256, type_value is the
            ' low byte that the display decodes and type_array is the byte above it.
            m_structSystemParameters.Relays(0).DeviceID.DeviceID = type_array * 256 + type_value

            '-------------------------------------------------------------------------
            type_array = 0
            ' Choice 2 sets type_array 1, so Relays(1) gets 259; choice 4, present only on
            ' SMART_10, stores code 7.
            Select Case dg_table(6, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 2
                Case 2
                    type_value = 3
                    type_array = 1
                Case 3
                    type_value = 10
                Case 4
                    type_value = 7
            End Select
            m_structSystemParameters.Relays(1).DeviceID.DeviceID = type_array * 256 + type_value

            '-------------------------------------------------------------------------
            type_array = 0
            ' Choice 2 stores 2 * 256 + 4 = 516 in Relays(2).
            Select Case dg_table(7, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 9
                Case 2
                    type_array = 2
                    type_value = 4
            End Select
            m_structSystemParameters.Relays(2).DeviceID.DeviceID = type_array * 256 + type_value

            '-------------------------------------------------------------------------
            type_array = 0
            ' Some choices write a second relay as well. Choice 1 puts 261 in Relays(5) and 5 in
            ' Relays(3); choice 2 puts 4 * 256 + 4 = 1028 in Relays(4) and then 3 * 256 + 4 = 772
            ' in Relays(3). type_array is changed inside each case because the line after the
            ' Select reuses it for Relays(3).
            Select Case dg_table(8, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 5
                    type_array = 1
                    m_structSystemParameters.Relays(5).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 0
                Case 2
                    type_value = 4
                    type_array = 4
                    m_structSystemParameters.Relays(4).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 3
            End Select
            m_structSystemParameters.Relays(3).DeviceID.DeviceID = type_array * 256 + type_value

            '-------------------------------------------------------------------------
            type_array = 0
            ' This row writes Relays(5) and Relays(6) only inside its cases; choice 0 writes
            ' nothing, so Relays(5) keeps the value set by the row-8 step above, or 0 from the
            ' clearing loop. For choice 3, Relays(5) becomes 266 and Relays(6) 522, both with low
            ' byte 10.
            Select Case dg_table(9, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 6
                    type_array = 1
                    m_structSystemParameters.Relays(6).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 0
                    m_structSystemParameters.Relays(5).DeviceID.DeviceID = type_array * 256 + type_value
                Case 2
                    type_value = 4
                    type_array = 1
                    m_structSystemParameters.Relays(6).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 0
                    m_structSystemParameters.Relays(5).DeviceID.DeviceID = type_array * 256 + type_value
                Case 3
                    type_value = 10
                    type_array = 1
                    m_structSystemParameters.Relays(5).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 2
                    m_structSystemParameters.Relays(6).DeviceID.DeviceID = type_array * 256 + type_value
            End Select
            '-------------------------------------------------------------------------
            type_array = 0
            ' On SMART_10, choice 1 stores plain code 8 in Relays(7).
            Select Case dg_table(10, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 8
            End Select
            m_structSystemParameters.Relays(7).DeviceID.DeviceID = type_array * 256 + type_value
            '-------------------------------------------------------------------------

            Select Case dg_table(11, 1)
                ' Inverse of the display mapping: index 1 stores code 2 for analog output 1, and
                ' for output 2 indices 1 and 2 store codes 2 and 3.
                Case 0
                    m_structSystemParameters.Ana_Output1 = 0
                Case 1
                    m_structSystemParameters.Ana_Output1 = 2
            End Select

            Select Case dg_table(12, 1)
                Case 0
                    m_structSystemParameters.Ana_Output2 = 0
                Case 1
                    m_structSystemParameters.Ana_Output2 = 2
                Case 2
                    m_structSystemParameters.Ana_Output2 = 3
            End Select

            m_structSystemParameters.Dig_In_2 = dg_table(13, 1)
            m_structSystemParameters.Pot = dg_table(14, 1)
            m_structSystemParameters.Cal_Steps = dg_table(15, 1)
            m_structSystemParameters.History_Res = dg_table(16, 1)
            ' Splits the HH:MM:SS text by position: characters 1-2, 4-5 and the last two; text in
            ' any other layout gives the wrong parts or a conversion error.
            m_structSystemParameters.Sys_Clock.Hour = Left(dg_table(17, 1), 2)
            m_structSystemParameters.Sys_Clock.Minute = Mid(dg_table(17, 1), 4, 2)
            m_structSystemParameters.Sys_Clock.Second = Right(dg_table(17, 1), 2)
            ' Rows 18 and 19 are skipped, so Unit and BaudRate are not taken from the grid.
            m_structSystemParameters.Curt_1(0) = dg_table(20, 1)
            m_structSystemParameters.Curt_1(1) = dg_table(21, 1)
            m_structSystemParameters.Curt_2(0) = dg_table(22, 1)
            m_structSystemParameters.Curt_2(1) = dg_table(23, 1)
            m_structSystemParameters.Empty_House = dg_table(24, 1)
            m_structSystemParameters.Temp_Unit = dg_table(25, 1)

            Dim dict_devices As New Dictionary(Of DevicesGroups, Short)

            dict_devices.Clear()
            ' The device list is emptied first, so it holds only entries for the relay codes just
            ' built.
            m_listDevices.Clear()

            ' Every relay with a non-zero GroupID is added to m_listDevices under a refined group
            ' value.
            For i As Integer = 0 To m_structSystemParameters.Relays.Length - 1
                If Not m_structSystemParameters.Relays(i).DeviceID.GroupID = 0 Then
                    ' Only the low byte of GroupID is used as the SmartExtendedRelay value.
                    Dim group As SmartExtendedRelay = m_structSystemParameters.Relays(i).DeviceID.GroupID >> 0 And &HFF
                    ' Group kinds with several members are narrowed by DeviceNumber, for example a
                    ' Fan with DeviceNumber 2 becomes Fan_Tunnel; a DeviceNumber not listed leaves
                    ' the broad group value unchanged.
                    Select Case group
                        Case SmartExtendedRelay.Set_Point
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Set_Point_Temp
                                Case 1
                                    group = SmartExtendedRelay.Set_Point_Humidity
                            End Select
                        Case SmartExtendedRelay.Sensor
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Sensor_Temp1
                                Case 1
                                    group = SmartExtendedRelay.Sensor_Temp2
                                Case 2
                                    group = SmartExtendedRelay.Sensor_Temp3
                                Case 3
                                    group = SmartExtendedRelay.Sensor_Temp4
                                Case 4
                                    group = SmartExtendedRelay.Sensor_Temp5
                                Case 5
                                    group = SmartExtendedRelay.Sensor_Temp6
                                Case 6
                                    group = SmartExtendedRelay.Sensor_Temp7
                            End Select
                        Case SmartExtendedRelay.Fan
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Fan_Exhaust
                                Case 1
                                    group = SmartExtendedRelay.Fan_Input
                                Case 2
                                    group = SmartExtendedRelay.Fan_Tunnel
                            End Select
                        ' Single-member kinds are replaced by their one specific value; AUX1 and
                        ' AUX2 keep their own.
                        Case SmartExtendedRelay.Alarm_Low
                            group = SmartExtendedRelay.Alarm_Low_AL1
                        Case SmartExtendedRelay.Doors
                            group = SmartExtendedRelay.Doors_Ventilation
                        Case SmartExtendedRelay.AUX1
                            group = SmartExtendedRelay.AUX1
                        Case SmartExtendedRelay.AUX2
                            group = SmartExtendedRelay.AUX2
                        Case SmartExtendedRelay.Heater
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Heater_1
                                Case 1
                                    group = SmartExtendedRelay.Heater_2
                            End Select
                        Case SmartExtendedRelay.Cooling
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Cooling_1
                                Case 1
                                    group = SmartExtendedRelay.Cooling_2
                            End Select
                        Case SmartExtendedRelay.Valve
                            group = SmartExtendedRelay.Valve_Humidity
                    End Select
                    ' Keyed by the refined group, with the relay's DeviceNumber as the value.
                    m_listDevices.Add(group, m_structSystemParameters.Relays(i).DeviceID.DeviceNumber)
                End If
            Next

        Else 'all others

            ' Rows 5 to 9 are encoded as on SMART_10, except that Relays(1) has no choice 4.
            type_array = 0
            Select Case dg_table(5, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 1
                Case 2
                    type_value = 3
            End Select
            m_structSystemParameters.Relays(0).DeviceID.DeviceID = type_array * 256 + type_value

            '-------------------------------------------------------------------------
            type_array = 0
            Select Case dg_table(6, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 2
                Case 2
                    type_value = 3
                    type_array = 1
                Case 3
                    type_value = 10
            End Select
            m_structSystemParameters.Relays(1).DeviceID.DeviceID = type_array * 256 + type_value

            '-------------------------------------------------------------------------
            type_array = 0
            Select Case dg_table(7, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 9
                Case 2
                    type_array = 2
                    type_value = 4
            End Select
            m_structSystemParameters.Relays(2).DeviceID.DeviceID = type_array * 256 + type_value

            '-------------------------------------------------------------------------
            type_array = 0
            Select Case dg_table(8, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 5
                    type_array = 1
                    m_structSystemParameters.Relays(5).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 0
                Case 2
                    type_value = 4
                    type_array = 4
                    m_structSystemParameters.Relays(4).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 3
            End Select
            m_structSystemParameters.Relays(3).DeviceID.DeviceID = type_array * 256 + type_value

            '-------------------------------------------------------------------------
            type_array = 0
            Select Case dg_table(9, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 6
                    type_array = 1
                    m_structSystemParameters.Relays(6).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 0
                    m_structSystemParameters.Relays(5).DeviceID.DeviceID = type_array * 256 + type_value
                Case 2
                    type_value = 4
                    type_array = 1
                    m_structSystemParameters.Relays(6).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 0
                    m_structSystemParameters.Relays(5).DeviceID.DeviceID = type_array * 256 + type_value
                Case 3
                    type_value = 10
                    type_array = 1
                    m_structSystemParameters.Relays(5).DeviceID.DeviceID = type_array * 256 + type_value
                    type_array = 2
                    m_structSystemParameters.Relays(6).DeviceID.DeviceID = type_array * 256 + type_value
            End Select

            ' Relays(7) choice 1 is stored as 5 * 256 + 4 = 1284 here, not as code 8 as on
            ' SMART_10.
            type_array = 0
            Select Case dg_table(10, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 4
                    type_array = 5
            End Select
            m_structSystemParameters.Relays(7).DeviceID.DeviceID = type_array * 256 + type_value

            ' Relays(8): choice 1 is 6 * 256 + 4 = 1540, choice 2 is plain code 7.
            type_array = 0
            Select Case dg_table(11, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 4
                    type_array = 6
                Case 2
                    type_value = 7
            End Select
            m_structSystemParameters.Relays(8).DeviceID.DeviceID = type_array * 256 + type_value

            ' Relays(9): choice 1 is code 8.
            type_array = 0
            Select Case dg_table(12, 1)
                Case 0
                    type_value = 0
                Case 1
                    type_value = 8
            End Select
            m_structSystemParameters.Relays(9).DeviceID.DeviceID = type_array * 256 + type_value

            ' Analog outputs sit two rows lower here, on rows 13 and 14.
            Select Case dg_table(13, 1)
                Case 0
                    m_structSystemParameters.Ana_Output1 = 0
                Case 1
                    m_structSystemParameters.Ana_Output1 = 2
            End Select

            Select Case dg_table(14, 1)
                Case 0
                    m_structSystemParameters.Ana_Output2 = 0
                Case 1
                    m_structSystemParameters.Ana_Output2 = 2
                Case 2
                    m_structSystemParameters.Ana_Output2 = 3
            End Select

            m_structSystemParameters.Dig_In_2 = dg_table(15, 1)
            m_structSystemParameters.Pot = dg_table(16, 1)
            m_structSystemParameters.Cal_Steps = dg_table(17, 1)
            m_structSystemParameters.History_Res = dg_table(18, 1)
            ' Clock text is on row 19 here and is split the same way.
            m_structSystemParameters.Sys_Clock.Hour = Left(dg_table(19, 1), 2)
            m_structSystemParameters.Sys_Clock.Minute = Mid(dg_table(19, 1), 4, 2)
            m_structSystemParameters.Sys_Clock.Second = Right(dg_table(19, 1), 2)
            ' Rows 20 and 21 (Unit and baud rate) are skipped, as rows 18 and 19 are on SMART_10.
            m_structSystemParameters.Curt_1(0) = dg_table(22, 1)
            m_structSystemParameters.Curt_1(1) = dg_table(23, 1)
            m_structSystemParameters.Curt_2(0) = dg_table(24, 1)
            m_structSystemParameters.Curt_2(1) = dg_table(25, 1)
            m_structSystemParameters.Empty_House = dg_table(26, 1)
            m_structSystemParameters.Temp_Unit = dg_table(27, 1)

            Dim dict_devices As New Dictionary(Of DevicesGroups, Short)

            dict_devices.Clear()
            m_listDevices.Clear()

            For i As Integer = 0 To m_structSystemParameters.Relays.Length - 1
                If Not m_structSystemParameters.Relays(i).DeviceID.GroupID = 0 Then
                    Dim group As SmartExtendedRelay = m_structSystemParameters.Relays(i).DeviceID.GroupID >> 0 And &HFF
                    Select Case group
                        Case SmartExtendedRelay.Set_Point
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Set_Point_Temp
                                Case 1
                                    group = SmartExtendedRelay.Set_Point_Humidity
                            End Select
                        Case SmartExtendedRelay.Sensor
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Sensor_Temp1
                                Case 1
                                    group = SmartExtendedRelay.Sensor_Temp2
                                Case 2
                                    group = SmartExtendedRelay.Sensor_Temp3
                                Case 3
                                    group = SmartExtendedRelay.Sensor_Temp4
                                Case 4
                                    group = SmartExtendedRelay.Sensor_Temp5
                                Case 5
                                    group = SmartExtendedRelay.Sensor_Temp6
                                Case 6
                                    group = SmartExtendedRelay.Sensor_Temp7
                                Case 7
                                    ' Outside SMART_10, sensor numbers 7 and 8 are also narrowed,
                                    ' to Sensor_Humidity and Sensor_Pressure.
                                    group = SmartExtendedRelay.Sensor_Humidity
                                Case 8
                                    group = SmartExtendedRelay.Sensor_Pressure
                            End Select
                        Case SmartExtendedRelay.Fan
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Fan_Exhaust
                                Case 1
                                    group = SmartExtendedRelay.Fan_Input
                                Case 2
                                    group = SmartExtendedRelay.Fan_Tunnel
                            End Select
                        Case SmartExtendedRelay.Alarm_Low
                            group = SmartExtendedRelay.Alarm_Low_AL1
                        Case SmartExtendedRelay.Doors
                            group = SmartExtendedRelay.Doors_Ventilation
                        Case SmartExtendedRelay.AUX1
                            group = SmartExtendedRelay.AUX1
                        Case SmartExtendedRelay.AUX2
                            group = SmartExtendedRelay.AUX2
                        Case SmartExtendedRelay.Heater
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Heater_1
                                Case 1
                                    group = SmartExtendedRelay.Heater_2
                            End Select
                        Case SmartExtendedRelay.Cooling
                            Select Case m_structSystemParameters.Relays(i).DeviceID.DeviceNumber
                                Case 0
                                    group = SmartExtendedRelay.Cooling_1
                                Case 1
                                    group = SmartExtendedRelay.Cooling_2
                            End Select
                        Case SmartExtendedRelay.Valve
                            group = SmartExtendedRelay.Valve_Humidity
                    End Select
                    m_listDevices.Add(group, m_structSystemParameters.Relays(i).DeviceID.DeviceNumber)
                End If
            Next

        End If

        ' After both branches, copies the rebuilt device list and six single values into the base
        ' class, so the base holds the same numbers that were just read from the grid.
        MyBase.Devices = m_listDevices
        MyBase.SmartCurve = m_structSystemParameters.Temp_Curve
        MyBase.VarFanBy = m_structSystemParameters.Var_Fan_By
        MyBase.TemperatureSensor3Function = m_structSystemParameters.Temp3_In_Out
        MyBase.Allow_Natural = m_structSystemParameters.Allow_Natural
        MyBase.temp_unit = m_structSystemParameters.Temp_Unit
        MyBase.EmptyHouse = m_structSystemParameters.Empty_House

    End Sub

    ''' <summary>
    ''' Gives every cell the same bounds, 0 and 0, with an empty message; the row and column are not
    ''' consulted. The range tests for this table are done in CheckValidation.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As System.Data.DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Checks one edited cell and returns a copy of the pre-edit table, with that cell set to the
    ''' new value or to its last accepted value, together with an error code and message.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult

        ' t1 is the upper and t2 the lower bound passed to CheckMinMaxValue.
        Dim t1 = 0
        Dim t2 = 0

        ' Working on a copy leaves TableDataBeforeChange itself untouched.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.No_Error
        m_objCheckValidationResult.ErrorMsg = ""

        Dim res As CheckValidErrorCodes = CheckDefaultValidation(value)

        ' If the default check rejects the text, the result goes back at once, with the cell
        ' unchanged in the copy and help_array not updated.
        If Not res = CheckValidErrorCodes.No_Error Then
            Return m_objCheckValidationResult
        End If

        If m_enumSmartType = SmartType.SMART_10 Then

            Select Case row_num
                ' The four curtain values are tested against 0 and 999.
                Case 20 To 23
                    t1 = 999
                    t2 = 0
                ' Cal_Steps is tested against 5 and 99.
                Case 15
                    t1 = 99
                    t2 = 5
                ' Rows without a range are accepted as typed and also stored in help_array.
                Case Else
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                    help_array(row_num, col_num) = value
                    Return m_objCheckValidationResult
            End Select

        Else
            Select Case row_num
                ' Same tests two rows lower: curtains on rows 22 to 25, Cal_Steps on row 17.
                Case 22 To 25
                    t1 = 999
                    t2 = 0
                Case 17
                    t1 = 99
                    t2 = 5
                Case Else
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                    help_array(row_num, col_num) = value
                    Return m_objCheckValidationResult
            End Select
        End If

        ' When CheckMinMaxValue rejects the value against t2 and t1, an error is returned and the
        ' cell goes back to its help_array value; otherwise the value is written to both the copy
        ' and help_array, so it becomes the new fallback.
        If Not Utilities.CheckMinMaxValue(value, t2, t1) Then
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Valid_Error_Min_Max_Value
            ' The message key is passed the list lower bound, "..." and upper bound, for example
            ' 5, ... and 99 for Cal_Steps.
            m_objCheckValidationResult.ErrorMsg = SetLanguageKey("Rsw2_Msg0", _
                                                                 New List(Of String)({t2.ToString, "...", t1.ToString}))
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            help_array(row_num, col_num) = value
        End If

        Return m_objCheckValidationResult
    End Function

End Class
