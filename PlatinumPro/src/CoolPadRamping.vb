' Holds a cool pad schedule as two fixed arrays: a 21-record non-ramping set and an 11-record
' ramping set. It moves both arrays to and from a conversion buffer, and shows one of them as an
' editable grid. The program setup's CoolRamping value picks the array (0 means non-ramping).
' PRE_STD, set from the controller type in InitializeTable, decides whether the ramping
' temperature differentials and the non-ramping from-temperature row appear. SetRowsAndColsNum
' sizes the grid, ConvertDataFromStructureToDataTable fills it, UpdateStruct writes edits back and
' GetMinMaxValue supplies per-cell limits, so InitializeTable and SetRowsAndColsNum must run
' before the grid methods.
Imports DalnoMex

Public Class CoolPadRamping
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Column positions of the non-ramping grid layout. IDX_DAY is column 0 in every layout; the
    ''' ramping layouts use literal column numbers instead of these constants.
    ''' </summary>
    Private IDX_DAY As Short = 0
    Private IDX_START_TIME As Short = 1
    Private IDX_END_TIME As Short = 2
    Private IDX_TEMP_ABOVE As Short = 3
    Private IDX_HUM_BELOW As Short = 4
    Private IDX_ON_SEC As Short = 5
    Private IDX_OFF_SEC As Short = 6
    ''' <summary>
    ''' Record counts of the two arrays. Element 0 of each array is carried by CopyData but never
    ''' shown, so only 20 and 10 rows reach the grid.
    ''' </summary>
    Private NORAMPING As Short = 21
    Private RAMPING As Short = 11

    ''' <summary>
    ''' VB array bounds are upper indexes, so NORAMPING - 1 = 20 gives 21 records (0..20), and
    ''' RAMPING - 1 = 10 gives 11 records.
    ''' </summary>
    Private Cool_Pad_NoRamping(NORAMPING - 1) As CoolPadNoRamping_Struct
    Private Cool_Pad_Ramping(RAMPING - 1) As CoolPadRamping_Struct
    ''' <summary>
    ''' 1 for the controller types listed in InitializeTable, otherwise 0; it stays 0 until
    ''' InitializeTable has run.
    ''' </summary>
    Private PRE_STD As Byte

    ''' <summary>
    ''' One non-ramping record; CopyData moves its fields in this declaration order, From_Temp last.
    ''' </summary>
    Public Structure CoolPadNoRamping_Struct
        Dim Day As Short
        Dim start As Short
        Dim P_End As Short
        Dim To_Hum As Short
        Dim P_On As Short
        Dim Off As Short
        Dim From_Temp As Single
    End Structure

    ''' <summary>
    ''' One ramping record. In PRE_STD 1 layouts the two temperature differentials are neither shown
    ''' nor edited, so UpdateStruct leaves them at whatever CopyData last loaded.
    ''' </summary>
    Public Structure CoolPadRamping_Struct
        Dim on_temp_dif As Single
        Dim off_temp_dif As Single
        Dim Day As Short
        Dim OnTime As Short
        Dim maxOff As Short
        Dim minOff As Short
    End Structure

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 36
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Any controller type not listed falls to PRE_STD 0, which is the layout that shows the
        ' ramping temperature differentials.
        Select Case m_enumPlatinumType
            Case DalnoMex.ControllerType.Harvest_N_Go, DalnoMex.ControllerType.PlatinumITC, DalnoMex.ControllerType.PlatinumITC_10, DalnoMex.ControllerType.PlatinumPro_12_8DR5, DalnoMex.ControllerType.PlatinumPro_12Base, DalnoMex.ControllerType.PlatinumPro_24_20DR5, DalnoMex.ControllerType.PlatinumPro_24DR5, DalnoMex.ControllerType.PlatinumPro_24Base, DalnoMex.ControllerType.PlatinumPro_Drytek

                PRE_STD = 1
            Case Else
                PRE_STD = 0

        End Select

    End Sub
    ''' <summary>
    ''' Returns an empty string when at least one device in the CoolPad output group is connected,
    ''' and otherwise the message key "PP_Message_CoolPad".
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String

        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("CoolPad", DalnoMex.TypeOfIO.Output) Then
            Return String.Empty
        Else
            Return "PP_Message_CoolPad"
        End If

    End Function


    ''' <summary>
    ''' The call order fixes the buffer layout in both directions: all 21 non-ramping records (7
    ''' fields each) come first, then all 11 ramping records (6 fields each). Reordering any call
    ''' shifts every later field.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        Dim z As Integer = 0
        Dim x As Object
        ' Starts at 1 and is shared by both loops, so the ramping records follow on directly from
        ' the non-ramping ones.
        Dim conv_i As Integer = 1   'conv_buf Index

        ' z always equals i here; it only serves as the array index.
        For i = 0 To NORAMPING - 1
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_NoRamping(z).Day, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_NoRamping(z).start, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_NoRamping(z).P_End, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_NoRamping(z).To_Hum, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_NoRamping(z).P_On, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_NoRamping(z).Off, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_NoRamping(z).From_Temp, data_direction, conv_i)
            z += 1
        Next i
        ' Only the record index restarts; conv_i is deliberately not reset.
        z = 0
        For i = 0 To RAMPING - 1
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_Ramping(z).on_temp_dif, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_Ramping(z).off_temp_dif, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_Ramping(z).Day, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_Ramping(z).OnTime, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_Ramping(z).maxOff, data_direction, conv_i)
            Call Utilities.ElementConverterA(conv_buf, Cool_Pad_Ramping(z).minOff, data_direction, conv_i)
            z += 1
        Next i
    End Sub

    ''' <summary>
    ''' Removes grid rows by field name so that only the fields of the active mode stay. With
    ''' PRE_STD 0, whichever mode is active also loses CoolPad_NoRamping_FromTemp_STD.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean

        Select Case PRE_STD
            Case 0
                ' CoolRamping 0 keeps the non-ramping fields; any other value keeps the ramping
                ' ones.
                Select Case m_objProgramSetup.CoolRamping
                    Case 0
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_OnTempDiff")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_OffTempDiff")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_OnTime")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_MaxOffTime")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_MinOffTime")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_FromTemp_STD")

                    Case Else
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_start")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_end")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_Tunnel")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_To_Hum")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_On")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_OFF")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_FromTemp_STD")

                End Select
            ' With PRE_STD 1, non-ramping mode keeps FromTemp_STD. Ramping mode also drops both
            ' temperature differentials, leaving day, on time, max off and min off, which matches
            ' the 4 columns set in SetRowsAndColsNum.
            Case 1
                Select Case m_objProgramSetup.CoolRamping
                    Case 0
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_OnTime")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_MaxOffTime")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_MinOffTime")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_OnTempDiff")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_OffTempDiff")
                    Case Else
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_start")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_end")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_Tunnel")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_To_Hum")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_On")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_OFF")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_NoRamping_FromTemp_STD")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_OnTempDiff")
                        Call Me.RemoveRowMDTByFieldName("CoolPad_Ramping_OffTempDiff")

                End Select
        End Select

        ' Always succeeds; no combination of PRE_STD and CoolRamping reports failure.
        Return True

    End Function
    ''' <summary>
    ''' Row counts leave out array element 0. For example, RAMPING = 11 gives 10 rows, and these
    ''' show elements 1..10.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        'Be sure to set Rows Num and Columns Num
        Select Case m_objProgramSetup.CoolRamping

            Case 0
                m_intTableTotalRows = NORAMPING - 1
                m_intTableTotalColumns = 7
            Case Else
                m_intTableTotalRows = RAMPING - 1
                ' PRE_STD 0 adds the on and off temperature differential columns to the four
                ' shared ones (6 in all); PRE_STD 1 shows only the four (4).
                Select Case PRE_STD
                    Case 0
                        m_intTableTotalColumns = 6
                    Case 1
                        m_intTableTotalColumns = 4
                End Select
        End Select


    End Sub
    ''' <summary>
    ''' Grid row i shows array element i + 1. The loop bounds come from m_intTableTotalRows, so
    ''' SetRowsAndColsNum must have run for the same CoolRamping value; otherwise 20 rows would
    ''' index past the 11-element ramping array.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)

        Dim i As Integer

        Select Case m_objProgramSetup.CoolRamping
            Case 0
                ' For example, row 0 shows Cool_Pad_NoRamping(1) and row 19 shows
                ' Cool_Pad_NoRamping(20). Start and end are stored as numbers and shown as times.
                For i = 0 To (m_intTableTotalRows - 1)
                    dg_table.AddData(Cool_Pad_NoRamping(i + 1).Day, i, IDX_DAY)
                    dg_table.AddData(Utilities.FromNumToTime(Cool_Pad_NoRamping(i + 1).start), i, IDX_START_TIME)
                    dg_table.AddData(Utilities.FromNumToTime(Cool_Pad_NoRamping(i + 1).P_End), i, IDX_END_TIME)
                    dg_table.AddData(DiffToView(Cool_Pad_NoRamping(i + 1).From_Temp), i, IDX_TEMP_ABOVE)
                    dg_table.AddData(Cool_Pad_NoRamping(i + 1).To_Hum, i, IDX_HUM_BELOW)
                    dg_table.AddData(Cool_Pad_NoRamping(i + 1).P_On, i, IDX_ON_SEC)
                    dg_table.AddData(Cool_Pad_NoRamping(i + 1).Off, i, IDX_OFF_SEC)
                Next i

            Case Else
                Select Case PRE_STD
                    ' Column order is day, on differential, off differential, on time, max off,
                    ' min off; the differentials go through DiffToView for display.
                    Case 0
                        For i = 0 To (m_intTableTotalRows - 1)
                            dg_table.AddData(Cool_Pad_Ramping(i + 1).Day, i, IDX_DAY)
                            dg_table.AddData(DiffToView(Cool_Pad_Ramping(i + 1).on_temp_dif), i, 1)
                            dg_table.AddData(DiffToView(Cool_Pad_Ramping(i + 1).off_temp_dif), i, 2)
                            dg_table.AddData(Cool_Pad_Ramping(i + 1).OnTime, i, 3)
                            dg_table.AddData(Cool_Pad_Ramping(i + 1).maxOff, i, 4)
                            dg_table.AddData(Cool_Pad_Ramping(i + 1).minOff, i, 5)
                        Next i
                    ' Same as above without the two differentials, so on time, max off and min off
                    ' move to columns 1 to 3.
                    Case Else
                        For i = 0 To (m_intTableTotalRows - 1)
                            dg_table.AddData(Cool_Pad_Ramping(i + 1).Day, i, IDX_DAY)
                            dg_table.AddData(Cool_Pad_Ramping(i + 1).OnTime, i, 1)
                            dg_table.AddData(Cool_Pad_Ramping(i + 1).maxOff, i, 2)
                            dg_table.AddData(Cool_Pad_Ramping(i + 1).minOff, i, 3)
                        Next i
                End Select
        End Select
        ' Runs after every cell is filled, so the help data is built from the final grid contents.
        Call UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Mirrors ConvertDataFromStructureToDataTable, with the same row-to-element offset and column
    ''' layout. Each cell is read with -1 as the third Item argument and converted back with CShort,
    ''' CSng, FromTimeToNum or DiffToTransmit. AbortTransmit is never set here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = Nothing)
        Dim i As Integer

        Select Case m_objProgramSetup.CoolRamping
            Case 0
                For i = 0 To (m_intTableTotalRows - 1)
                    Cool_Pad_NoRamping(i + 1).Day = CShort(dg_table.Item(i, IDX_DAY, -1))
                    Cool_Pad_NoRamping(i + 1).start = Utilities.FromTimeToNum(dg_table.Item(i, IDX_START_TIME, -1))
                    Cool_Pad_NoRamping(i + 1).P_End = Utilities.FromTimeToNum(dg_table.Item(i, IDX_END_TIME, -1))
                    ' The displayed differential goes through DiffToTransmit before storing, where
                    ' ConvertDataFromStructureToDataTable used DiffToView.
                    Cool_Pad_NoRamping(i + 1).From_Temp = DiffToTransmit(CSng(dg_table.Item(i, IDX_TEMP_ABOVE, -1)))
                    Cool_Pad_NoRamping(i + 1).To_Hum = CShort(dg_table.Item(i, IDX_HUM_BELOW, -1))
                    Cool_Pad_NoRamping(i + 1).P_On = CShort(dg_table.Item(i, IDX_ON_SEC, -1))
                    Cool_Pad_NoRamping(i + 1).Off = CShort(dg_table.Item(i, IDX_OFF_SEC, -1))
                Next i

            Case Else
                Select Case PRE_STD
                    Case 0
                        For i = 0 To (m_intTableTotalRows - 1)
                            Cool_Pad_Ramping(i + 1).Day = CShort(dg_table.Item(i, IDX_DAY, -1))
                            Cool_Pad_Ramping(i + 1).on_temp_dif = DiffToTransmit(CSng(dg_table.Item(i, 1, -1)))
                            Cool_Pad_Ramping(i + 1).off_temp_dif = DiffToTransmit(CSng(dg_table.Item(i, 2, -1)))
                            Cool_Pad_Ramping(i + 1).OnTime = CShort(dg_table.Item(i, 3, -1))
                            Cool_Pad_Ramping(i + 1).maxOff = CShort(dg_table.Item(i, 4, -1))
                            Cool_Pad_Ramping(i + 1).minOff = CShort(dg_table.Item(i, 5, -1))
                        Next i

                    Case Else
                        ' on_temp_dif and off_temp_dif are not written in this layout, so they
                        ' keep their previous values.
                        For i = 0 To (m_intTableTotalRows - 1)
                            Cool_Pad_Ramping(i + 1).Day = CShort(dg_table.Item(i, IDX_DAY, -1))
                            Cool_Pad_Ramping(i + 1).OnTime = CShort(dg_table.Item(i, 1, -1))
                            Cool_Pad_Ramping(i + 1).maxOff = CShort(dg_table.Item(i, 2, -1))
                            Cool_Pad_Ramping(i + 1).minOff = CShort(dg_table.Item(i, 3, -1))
                        Next i
                End Select
        End Select

    End Sub


    ''' <summary>
    ''' Builds the limits for one cell from PRE_STD, CoolRamping and the column. Some limits read
    ''' other cells of the same row from CheckValidationChanges, which holds the values being
    ''' edited.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject

        ' Defaults that apply to any column without its own case, for example the start and end
        ' time columns, which get 0 and 0 with an empty message.
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""
        Dim prevData As Object

        Select Case PRE_STD

            Case 0
                Select Case m_objProgramSetup.CoolRamping
                    Case 0
                        Select Case col_num

                            Case IDX_DAY
                                m_objNumricMinMaxValue.MinValue = CStr(-7)
                                m_objNumricMinMaxValue.MaxValue = CStr(999)

                            ' The temperature bounds go through DiffToView so they are in the same
                            ' units as the displayed cell.
                            Case IDX_TEMP_ABOVE
                                m_objNumricMinMaxValue.MinValue = DiffToView(-10.0!)
                                m_objNumricMinMaxValue.MaxValue = DiffToView(+20.0!)

                            Case IDX_HUM_BELOW
                                m_objNumricMinMaxValue.MinValue = CStr(+0)
                                m_objNumricMinMaxValue.MaxValue = CStr(+100)

                            Case IDX_ON_SEC, IDX_OFF_SEC
                                m_objNumricMinMaxValue.MinValue = CStr(+0)
                                m_objNumricMinMaxValue.MaxValue = CStr(+9999)
                        End Select

                    Case Else
                        Select Case col_num

                            Case 0
                                m_objNumricMinMaxValue.MinValue = CStr(-7)
                                m_objNumricMinMaxValue.MaxValue = CStr(999)
                            Case 1
                                m_objNumricMinMaxValue.MinValue = DiffToView(-20.0!)
                                m_objNumricMinMaxValue.MaxValue = DiffToView(+20.0!)
                            Case 2
                                m_objNumricMinMaxValue.MinValue = DiffToView(-20.0!)
                                ' The off differential must sit at least DiffToView(0.5) below the
                                ' on differential being edited in column 1. For example, if the on
                                ' differential shows 3.0 and DiffToView(0.5) gives 0.5, the
                                ' maximum is 2.5.
                                prevData = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num - 1)
                                m_objNumricMinMaxValue.MaxValue = prevData - DiffToView(0.5!)

                            Case 3
                                m_objNumricMinMaxValue.MinValue = CStr(+0)
                                m_objNumricMinMaxValue.MaxValue = CStr(999)
                            Case 4
                                m_objNumricMinMaxValue.MinValue = CStr(0)
                                m_objNumricMinMaxValue.MaxValue = CStr(999)
                                ' When the edited max off is below the current min off in column
                                ' 5, the min off cell takes the max off cell's help_array entry.
                                If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) < m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num + 1) Then
                                    help_array(row_num, col_num + 1) = help_array(row_num, col_num)
                                End If
                            Case 5
                                m_objNumricMinMaxValue.MinValue = CStr(+0)
                                ' Min off is capped by the row's max off, so max off 120 limits
                                ' min off to 0..120.
                                m_objNumricMinMaxValue.MaxValue = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num - 1)

                        End Select
                End Select

            Case 1

                ' The non-ramping limits here are the same as in the PRE_STD 0 branch.
                Select Case m_objProgramSetup.CoolRamping

                    Case 0
                        Select Case col_num
                            Case IDX_DAY
                                m_objNumricMinMaxValue.MinValue = CStr(-7)
                                m_objNumricMinMaxValue.MaxValue = CStr(999)
                            Case IDX_TEMP_ABOVE
                                m_objNumricMinMaxValue.MinValue = DiffToView(-10.0!)
                                m_objNumricMinMaxValue.MaxValue = DiffToView(+20.0!)
                            Case IDX_HUM_BELOW
                                m_objNumricMinMaxValue.MinValue = CStr(+0)
                                m_objNumricMinMaxValue.MaxValue = CStr(+100)
                            Case IDX_ON_SEC, IDX_OFF_SEC
                                m_objNumricMinMaxValue.MinValue = CStr(+0)
                                m_objNumricMinMaxValue.MaxValue = CStr(+9999)
                        End Select
                    ' Without the differential columns, on time is column 1, max off is column 2
                    ' and min off is column 3, and the same max/min coupling applies one column
                    ' earlier.
                    Case Else
                        Select Case col_num
                            Case 0
                                m_objNumricMinMaxValue.MinValue = CStr(-7)
                                m_objNumricMinMaxValue.MaxValue = CStr(999)
                            Case 1
                                m_objNumricMinMaxValue.MinValue = CStr(+0)
                                m_objNumricMinMaxValue.MaxValue = CStr(999)
                            Case 2
                                m_objNumricMinMaxValue.MinValue = CStr(+0)
                                m_objNumricMinMaxValue.MaxValue = CStr(999)
                                ' Same help_array copy as in the PRE_STD 0 layout, from the max
                                ' off cell to the min off cell in column 3.
                                If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) < m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num + 1) Then
                                    help_array(row_num, col_num + 1) = help_array(row_num, col_num)
                                End If
                            Case 3
                                m_objNumricMinMaxValue.MinValue = CStr(+0)
                                ' Min off here is capped by the max off in column 2 of the same
                                ' row.
                                m_objNumricMinMaxValue.MaxValue = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num - 1))

                        End Select
                End Select
        End Select

        ' The same member object is returned on every call, so the next call overwrites limits
        ' that a caller still holds.
        Return m_objNumricMinMaxValue

    End Function

End Class
