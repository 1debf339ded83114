''' <summary>
''' Keeps a table of up to 15 day rows of target, heat, tunnel and alarm temperatures, and moves it
''' between a device byte buffer, lists of fixed-layout records and an editable grid.
''' InitializeTable must run first: it picks the record layout and minimum temperature from
''' MemoryVersion and places the columns by ventilation mode. CopyDataForReceive fills a record list
''' that ConvertDataFromStructureToDataTable shows in the grid. UpdateStruct rebuilds that list from
''' the grid, and CopyDataForTransmit writes it back. CheckValidation and GetMinMaxValue keep heat
''' and low alarm at or below each row's target, and tunnel and high alarm at or above it.
''' </summary>
Public Class TemperatureCurve
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Not a Const. InitializeTable sets it to -20 or 0.5 from MemoryVersion, and GetMinMaxValue
    ''' lowers it to -20 for Table_Version 3 and up. It always passes through TempToView before it
    ''' is compared with grid values.
    ''' </summary>
    Private MIN_TEMP As Single = 0.5
    ''' <summary>
    ''' Upper bound for every temperature column. Like MIN_TEMP, it is converted by TempToView
    ''' before it is used as a grid limit.
    ''' </summary>
    Private Const MAX_TEMP As Single = 50
    ''' <summary>
    ''' DAY_COL and TARGET_COL are 0 and 1 in every mode. The remaining column fields are assigned
    ''' by InitializeTable.
    ''' </summary>
    Private DAY_COL As Byte = 0
    Private TARGET_COL As Byte = 1
    ''' <summary>
    ''' Assigned only in STANDARD vent mode. In other modes HEAT_COL and TUNNEL_COL keep 0, the same
    ''' value as DAY_COL.
    ''' </summary>
    Private HEAT_COL As Byte
    Private TUNNEL_COL As Byte
    Private LOW_ALARM_COL As Byte
    Private HI_ALARM_COL As Byte
    ''' <summary>
    ''' Set only when MemoryVersion is 17 or more, otherwise it stays 0. Version 3 tables place the
    ''' two floor-heat columns at TUN_HI_COL + 1 and TUN_HI_COL + 2.
    ''' </summary>
    Private TUN_HI_COL As Byte
    ''' <summary>
    ''' A Single despite its prefix. It holds the row's target as read before the edit, or the newly
    ''' accepted target. Heat, tunnel and alarm checks use it as their bound.
    ''' </summary>
    Private m_intTargetTemperatureForDay As Single

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 29
        _ShowColumnsHeader = True
        enable_send_to = True
        ' Grid row count. The transfer loops run 0 To this value, so they move one more record
        ' than there are grid rows.
        m_intTableTotalRows = 15

    End Sub
    ''' <summary>
    ''' Record used when Table_Version is below 3. No method here reads or writes DiviceNumber.
    ''' </summary>
    Public Structure TemperatureCurve_Struct
        Dim Day As Short
        Dim Vent As Single
        Dim Heat As Single
        Dim Cool As Single
        Dim Lo_Alarm As Single
        Dim Hi_Alarm As Single
        Dim floorVarHeat1 As Single
        Dim floorVarHeat2 As Single
        Dim DiviceNumber As Short
    End Structure
    ''' <summary>
    ''' Record for Table_Version 3 and up. Tun_Hi_Alarm sits between Hi_Alarm and floorVarHeat1,
    ''' which matches the order used by both copy methods.
    ''' </summary>
    Public Structure TemperatureCurve_Struct_Ver3
        Dim Day As Short
        Dim Vent As Single
        Dim Heat As Single
        Dim Cool As Single
        Dim Lo_Alarm As Single
        Dim Hi_Alarm As Single
        Dim Tun_Hi_Alarm As Single
        Dim floorVarHeat1 As Single
        Dim floorVarHeat2 As Single
        Dim DiviceNumber As Short
    End Structure
    ''' <summary>
    ''' Only the list matching Table_Version is filled or read. Each list holds m_intTableTotalRows
    ''' + 1 records, and record 0 is never shown in the grid.
    ''' </summary>
    Dim m_listStructTemperatureCurve As New List(Of TemperatureCurve_Struct)
    Dim m_listStructTemperatureCurve_Ver3 As New List(Of TemperatureCurve_Struct_Ver3)
    ''' <summary>
    ''' Typed Object so that the same late-bound member accesses work on either structure. It holds
    ''' whichever record is being copied or built.
    ''' </summary>
    Dim m_objTemperatureCurve As Object

    ''' <summary>
    ''' Initialize Table
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <param name="RelatedObjects"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' MemoryVersion 16 and up uses the layout with the tunnel high alarm and allows
        ' temperatures down to -20. Older memory keeps 0.5 as the minimum.
        If MemoryVersion >= 16 Then
            m_objTemperatureCurve = New TemperatureCurve_Struct_Ver3
            MIN_TEMP = -20
        Else
            m_objTemperatureCurve = New TemperatureCurve_Struct
            MIN_TEMP = 0.5
        End If
        ' Record size is the Len of the structure chosen just above, so it follows the
        ' MemoryVersion choice.
        m_intRecordSize = Len(m_objTemperatureCurve)


        ' STANDARD mode shows heat and tunnel columns at 2 and 3 and pushes the alarms to 4 and 5.
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.STANDARD Then
            HEAT_COL = 2
            TUNNEL_COL = 3
            LOW_ALARM_COL = 4
            HI_ALARM_COL = 5
            ' The tunnel high alarm column exists only from MemoryVersion 17. Below that,
            ' TUN_HI_COL stays 0.
            If MemoryVersion >= 17 Then
                TUN_HI_COL = 6
            End If

        Else
            ' Without heat and tunnel columns, the alarms move left to columns 2 and 3, and the
            ' tunnel high alarm moves to 4.
            LOW_ALARM_COL = 2
            HI_ALARM_COL = 3
            If MemoryVersion >= 17 Then
                TUN_HI_COL = 4
            End If

        End If

    End Sub
    ''' <summary>
    ''' Copy Data For Receive
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub CopyDataForReceive()
        ' p starts at 1. The same variable is passed to every ElementConverterA call, in the same
        ' sequence that CopyDataForTransmit uses.
        Dim p As Integer = 1

        ' Both lists are emptied, so a receive never appends to records from an earlier read.
        m_listStructTemperatureCurve.Clear()
        m_listStructTemperatureCurve_Ver3.Clear()
        ' Inclusive loop: with 15 rows it reads 16 records, indices 0 to 15. Grid row r later
        ' comes from record r + 1.
        For x As Integer = 0 To m_intTableTotalRows

            ' Here Table_Version, not MemoryVersion, decides which record layout each buffer entry
            ' is read into.
            If Table_Version < 3 Then
                m_objTemperatureCurve = New TemperatureCurve_Struct
            Else
                m_objTemperatureCurve = New TemperatureCurve_Struct_Ver3
            End If

            ' Field order per record is Day, Vent, Heat, Cool, Lo_Alarm, Hi_Alarm, then
            ' Tun_Hi_Alarm from version 3, then both floor-heat values from version 2. A version 1
            ' record therefore has six fields, and a version 3 record has nine.
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Day, m_enumDataDirection, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Vent, m_enumDataDirection, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Heat, m_enumDataDirection, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Cool, m_enumDataDirection, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Lo_Alarm, m_enumDataDirection, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Hi_Alarm, m_enumDataDirection, p)
            If Table_Version >= 3 Then
                DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Tun_Hi_Alarm, m_enumDataDirection, p)
            End If
            If Table_Version >= 2 Then
                DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.floorVarHeat1, m_enumDataDirection, p)
                DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.floorVarHeat2, m_enumDataDirection, p)
            End If

            ' Each record goes into the list that matches its layout, so the other list stays
            ' empty after this receive.
            If Table_Version >= 3 Then
                m_listStructTemperatureCurve_Ver3.Add(m_objTemperatureCurve)
            Else
                m_listStructTemperatureCurve.Add(m_objTemperatureCurve)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Copy Data For Transmit
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub CopyDataForTransmit()

        Dim p As Integer = 1

        ' Precondition: the list for the current Table_Version must already hold
        ' m_intTableTotalRows + 1 records, from CopyDataForReceive or UpdateStruct. Otherwise
        ' Item(x) throws ArgumentOutOfRangeException.
        For x As Integer = 0 To m_intTableTotalRows

            If Table_Version < 3 Then
                m_objTemperatureCurve = m_listStructTemperatureCurve.Item(x)
            Else
                m_objTemperatureCurve = m_listStructTemperatureCurve_Ver3.Item(x)
            End If

            ' Same field order and optional fields as CopyDataForReceive. The direction is fixed
            ' to PCToDevice instead of m_enumDataDirection.
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Day, DalnoMex.DataDirection.PCToDevice, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Vent, DalnoMex.DataDirection.PCToDevice, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Heat, DalnoMex.DataDirection.PCToDevice, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Cool, DalnoMex.DataDirection.PCToDevice, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Lo_Alarm, DalnoMex.DataDirection.PCToDevice, p)
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Hi_Alarm, DalnoMex.DataDirection.PCToDevice, p)
            If Table_Version >= 3 Then
                DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.Tun_Hi_Alarm, DalnoMex.DataDirection.PCToDevice, p)
            End If
            If Table_Version >= 2 Then
                DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.floorVarHeat1, DalnoMex.DataDirection.PCToDevice, p)
                DalnoMex.Utilities.ElementConverterA(conv_buf, m_objTemperatureCurve.floorVarHeat2, DalnoMex.DataDirection.PCToDevice, p)
            End If


        Next
    End Sub

    ''' <summary>
    '''     Remove row with fieldname in MDT
    ''' </summary>
    ''' <param name="SelectedLanguage">selected language</param>
    ''' <param name="isWeb">True if you want to set this table for WEB</param>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean

        ' Pending property updates are cleared before any field rows are removed.
        m_listObjMTDPropertiesUpdate.Clear()
        Dim floorHeatCount As Integer = Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.Output)
        ' Only platinum type 1117 hides floor-heat rows. With 0 outputs both rows go, with 1
        ' output the second goes, and with 2 or more nothing is removed. Other types keep both
        ' rows.
        If Me.m_enumPlatinumType = 1117 Then
            If floorHeatCount = 0 Then
                Me.RemoveRowMDTByFieldName("TemperatureCurve_FloorHeat1")
                Me.RemoveRowMDTByFieldName("TemperatureCurve_FloorHeat2")
            End If
            If floorHeatCount = 1 Then
                Me.RemoveRowMDTByFieldName("TemperatureCurve_FloorHeat2")
            End If
        End If
        ' Returns True on every path.
        Return True
    End Function

    ''' <summary>
    ''' Set table rows and cols num
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        ' Resets the row count to 15 before the columns are counted.
        m_intTableTotalRows = 15

        ' Example: version 3, STANDARD mode, type 1106 and two floor-heat outputs give 7 + 2 = 9
        ' columns. Columns 7 and 8 are then TUN_HI_COL + 1 and TUN_HI_COL + 2 when TUN_HI_COL is
        ' 6.
        Select Case Table_Version
            Case 1, 2
                If m_objProgramSetup.VentMode = DalnoMex.VentMode.STANDARD Then
                    m_intTableTotalColumns = 6

                    ' Version 2 adds one column per floor-heat output only for type 1117. Version
                    ' 3 also does this for type 1106.
                    If Table_Version >= 2 And m_enumPlatinumType = 1117 Then
                        m_intTableTotalColumns += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.Output)
                    End If

                Else
                    ' Non-STANDARD mode shows Day, Target, Low alarm and High alarm. Version 3
                    ' adds the tunnel high alarm, which makes 5 columns.
                    m_intTableTotalColumns = 4

                End If
            Case Else
                If m_objProgramSetup.VentMode = DalnoMex.VentMode.STANDARD Then
                    m_intTableTotalColumns = 7

                    If Table_Version >= 2 And (m_enumPlatinumType = 1106 Or m_enumPlatinumType = 1117) Then
                        m_intTableTotalColumns += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.Output)
                    End If
                Else
                    m_intTableTotalColumns = 5

                End If
        End Select
    End Sub
    ''' <summary>
    ''' Convert data from table buffer to datatable
    ''' </summary>
    ''' <param name="dg_table">ByRef datagridTable</param>
    ''' <param name="SelectedLanguage">Selected language</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        Dim rowIndex As Integer
        Dim IsNightMode As Boolean = False
        Select Case Table_Version
            Case 1, 2
                ' Grid row r reads record r + 1, so the leading record written by
                ' CopyDataForReceive or UpdateStruct is skipped.
                For rowIndex = 0 To m_intTableTotalRows - 1
                    m_objTemperatureCurve = m_listStructTemperatureCurve.Item(rowIndex + 1)
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.STANDARD Then
                        dg_table.AddData(m_objTemperatureCurve.Day, rowIndex, DAY_COL)
                        ' A Day value of 0 marks the row as night mode, and every temperature in
                        ' that row is passed to TempToView with that flag.
                        IsNightMode = IIf(m_objTemperatureCurve.Day = 0, True, False)
                        ' Vent fills the target column and Cool fills the tunnel column.
                        ' UpdateStruct maps them back the same way.
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Vent, IsNightMode), rowIndex, TARGET_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Heat, IsNightMode), rowIndex, HEAT_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Cool, IsNightMode), rowIndex, TUNNEL_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Lo_Alarm, IsNightMode), rowIndex, LOW_ALARM_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Hi_Alarm, IsNightMode), rowIndex, HI_ALARM_COL)

                        If Table_Version >= 2 And m_enumPlatinumType = 1117 Then

                            ' Only counts of 1 or 2 fill floor-heat columns. Any other count
                            ' leaves them untouched.
                            Select Case m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.Output)
                                Case 1
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat1, IsNightMode), rowIndex, 6)
                                Case 2
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat1, IsNightMode), rowIndex, 6)
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat2, IsNightMode), rowIndex, 7)
                            End Select

                        End If
                    Else
                        ' In non-STANDARD mode the record's Heat and Cool values are not shown at
                        ' all.
                        dg_table.AddData(m_objTemperatureCurve.Day, rowIndex, DAY_COL)
                        IsNightMode = IIf(m_objTemperatureCurve.Day = 0, True, False)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Vent, IsNightMode), rowIndex, TARGET_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Lo_Alarm, IsNightMode), rowIndex, LOW_ALARM_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Hi_Alarm, IsNightMode), rowIndex, HI_ALARM_COL)
                    End If

                Next
            Case Else
                For rowIndex = 0 To m_intTableTotalRows - 1
                    m_objTemperatureCurve = m_listStructTemperatureCurve_Ver3.Item(rowIndex + 1)
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.STANDARD Then
                        dg_table.AddData(m_objTemperatureCurve.Day, rowIndex, DAY_COL)
                        IsNightMode = IIf(m_objTemperatureCurve.Day = 0, True, False)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Vent, IsNightMode), rowIndex, TARGET_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Heat, IsNightMode), rowIndex, HEAT_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Cool, IsNightMode), rowIndex, TUNNEL_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Lo_Alarm, IsNightMode), rowIndex, LOW_ALARM_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Hi_Alarm, IsNightMode), rowIndex, HI_ALARM_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Tun_Hi_Alarm, IsNightMode), rowIndex, TUN_HI_COL)

                        ' Unlike versions 1 and 2, type 1106 also shows floor heat here, and no
                        ' Table_Version test is needed because this branch is version 3 and up.
                        If m_enumPlatinumType = 1106 Or m_enumPlatinumType = 1117 Then

                            Select Case m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.Output)
                                Case 1
                                    ' Floor-heat values follow directly after the tunnel high
                                    ' alarm column.
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat1, IsNightMode), rowIndex, TUN_HI_COL + 1)
                                Case 2
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat1, IsNightMode), rowIndex, TUN_HI_COL + 1)
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat2, IsNightMode), rowIndex, TUN_HI_COL + 2)
                            End Select

                        End If
                    Else
                        dg_table.AddData(m_objTemperatureCurve.Day, rowIndex, DAY_COL)
                        IsNightMode = IIf(m_objTemperatureCurve.Day = 0, True, False)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Vent, IsNightMode), rowIndex, TARGET_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Lo_Alarm, IsNightMode), rowIndex, LOW_ALARM_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Hi_Alarm, IsNightMode), rowIndex, HI_ALARM_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Tun_Hi_Alarm, IsNightMode), rowIndex, TUN_HI_COL)
                    End If

                Next
        End Select
        'create the Help Array for this table
        UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Update Structure
    ''' </summary>
    ''' <param name="dg_table">ByRef datagridTable</param>
    ''' <param name="AbortTransmit">Optional If true Abort the Transmit</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim rowIndex As Integer
        Select Case Table_Version
            Case 1, 2
                ' The list for this version is disposed and rebuilt entirely from the grid, so no
                ' earlier record survives.
                DalnoMex.Utilities.DisposeObject(m_listStructTemperatureCurve)
                m_listStructTemperatureCurve = New List(Of TemperatureCurve_Struct)
                m_objTemperatureCurve = New TemperatureCurve_Struct
                ' A blank leading record keeps grid row r at index r + 1. This matches the receive
                ' layout and the m_intTableTotalRows + 1 records that CopyDataForTransmit sends.
                m_listStructTemperatureCurve.Add(m_objTemperatureCurve)
                For rowIndex = 0 To m_intTableTotalRows - 1
                    m_objTemperatureCurve = New TemperatureCurve_Struct
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.STANDARD Then
                        ' CShort throws InvalidCastException if the Day cell holds non-numeric
                        ' text.
                        m_objTemperatureCurve.Day = CShort(dg_table.Item(rowIndex, DAY_COL))
                        ' TempToTransmit reverses the TempToView conversion applied when the grid
                        ' was filled.
                        m_objTemperatureCurve.Vent = TempToTransmit(dg_table.Item(rowIndex, TARGET_COL))
                        m_objTemperatureCurve.Heat = TempToTransmit(dg_table.Item(rowIndex, HEAT_COL))
                        m_objTemperatureCurve.Cool = TempToTransmit(dg_table.Item(rowIndex, TUNNEL_COL))
                        m_objTemperatureCurve.Lo_Alarm = TempToTransmit(dg_table.Item(rowIndex, LOW_ALARM_COL))
                        m_objTemperatureCurve.Hi_Alarm = TempToTransmit(dg_table.Item(rowIndex, HI_ALARM_COL))

                        If Table_Version >= 2 And m_enumPlatinumType = 1117 Then

                            ' With one output, column 6 fills floorVarHeat1. With two outputs,
                            ' columns 6 and 7 fill both fields. With any other count, both
                            ' floor-heat fields stay 0.
                            Select Case m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.Output)
                                Case 1

                                    If Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.Output) = 0 Then
                                        m_objTemperatureCurve.floorVarHeat2 = TempToTransmit(dg_table.Item(rowIndex, 6))
                                    Else
                                        m_objTemperatureCurve.floorVarHeat1 = TempToTransmit(dg_table.Item(rowIndex, 6))
                                    End If

                                Case 2
                                    m_objTemperatureCurve.floorVarHeat1 = TempToTransmit(dg_table.Item(rowIndex, 6))
                                    m_objTemperatureCurve.floorVarHeat2 = TempToTransmit(dg_table.Item(rowIndex, 7))
                                Case Else

                            End Select

                        End If


                    Else
                        ' In non-STANDARD mode no grid columns exist for Heat and Cool, so they
                        ' stay 0 in the rebuilt record.
                        m_objTemperatureCurve.Day = CShort(dg_table.Item(rowIndex, DAY_COL))
                        m_objTemperatureCurve.Vent = TempToTransmit(dg_table.Item(rowIndex, TARGET_COL))
                        m_objTemperatureCurve.Lo_Alarm = TempToTransmit(dg_table.Item(rowIndex, LOW_ALARM_COL))
                        m_objTemperatureCurve.Hi_Alarm = TempToTransmit(dg_table.Item(rowIndex, HI_ALARM_COL))
                    End If

                    ' Each row's record is appended after the leading blank record, in grid order.
                    m_listStructTemperatureCurve.Add(m_objTemperatureCurve)
                Next
            Case Else
                DalnoMex.Utilities.DisposeObject(m_listStructTemperatureCurve_Ver3)
                m_listStructTemperatureCurve_Ver3 = New List(Of TemperatureCurve_Struct_Ver3)
                m_objTemperatureCurve = New TemperatureCurve_Struct_Ver3
                ' Same leading blank record as in the version 1 and 2 branch, so indexes match
                ' CopyDataForTransmit.
                m_listStructTemperatureCurve_Ver3.Add(m_objTemperatureCurve)

                For rowIndex = 0 To m_intTableTotalRows - 1
                    m_objTemperatureCurve = New TemperatureCurve_Struct_Ver3
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.STANDARD Then
                        m_objTemperatureCurve.Day = CShort(dg_table.Item(rowIndex, DAY_COL))
                        m_objTemperatureCurve.Vent = TempToTransmit(dg_table.Item(rowIndex, TARGET_COL))
                        m_objTemperatureCurve.Heat = TempToTransmit(dg_table.Item(rowIndex, HEAT_COL))
                        m_objTemperatureCurve.Cool = TempToTransmit(dg_table.Item(rowIndex, TUNNEL_COL))
                        m_objTemperatureCurve.Lo_Alarm = TempToTransmit(dg_table.Item(rowIndex, LOW_ALARM_COL))
                        m_objTemperatureCurve.Hi_Alarm = TempToTransmit(dg_table.Item(rowIndex, HI_ALARM_COL))
                        ' The tunnel high alarm is read from TUN_HI_COL in both vent modes for
                        ' version 3.
                        m_objTemperatureCurve.Tun_Hi_Alarm = TempToTransmit(dg_table.Item(rowIndex, TUN_HI_COL))

                        If (m_enumPlatinumType = 1106 Or m_enumPlatinumType = 1117) Then
                            ' Floor-heat cells sit after TUN_HI_COL. Counts other than 1 or 2
                            ' leave both fields at 0.
                            Select Case m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.Output)
                                Case 1

                                    If Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.Output) = 0 Then
                                        m_objTemperatureCurve.floorVarHeat2 = TempToTransmit(dg_table.Item(rowIndex, TUN_HI_COL + 1))
                                    Else
                                        m_objTemperatureCurve.floorVarHeat1 = TempToTransmit(dg_table.Item(rowIndex, TUN_HI_COL + 1))
                                    End If

                                Case 2
                                    m_objTemperatureCurve.floorVarHeat1 = TempToTransmit(dg_table.Item(rowIndex, TUN_HI_COL + 1))
                                    m_objTemperatureCurve.floorVarHeat2 = TempToTransmit(dg_table.Item(rowIndex, TUN_HI_COL + 2))
                                Case Else

                            End Select
                        End If

                    Else
                        m_objTemperatureCurve.Day = CShort(dg_table.Item(rowIndex, DAY_COL))
                        m_objTemperatureCurve.Vent = TempToTransmit(dg_table.Item(rowIndex, TARGET_COL))
                        m_objTemperatureCurve.Lo_Alarm = TempToTransmit(dg_table.Item(rowIndex, LOW_ALARM_COL))
                        m_objTemperatureCurve.Hi_Alarm = TempToTransmit(dg_table.Item(rowIndex, HI_ALARM_COL))
                        m_objTemperatureCurve.Tun_Hi_Alarm = TempToTransmit(dg_table.Item(rowIndex, TUN_HI_COL))
                    End If

                    m_listStructTemperatureCurve_Ver3.Add(m_objTemperatureCurve)
                Next
        End Select

    End Sub

    ''' <summary>
    '''     Check Min Max value for this column. 
    ''' </summary>
    ''' <param name="row_num">The row we are validate value</param>
    ''' <param name="col_num">The col we are validate value</param>
    ''' <param name="dt_table">datagridTable</param>
    ''' <param name="UserUnitSettings">=> me.m_objProgramSetup.UserUnitsSettings</param>
    ''' <returns>NumricMinMaxValueObject</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject

        ' The returned object is a single shared instance, reset here and overwritten on every
        ' call.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        ' From Table_Version 3, MIN_TEMP stays at -20 for all later calls, including the range
        ' checks in CheckValidation.
        If Table_Version >= 3 Then
            MIN_TEMP = -20
        End If

        If m_objProgramSetup.VentMode = DalnoMex.VentMode.STANDARD Then
            Select Case col_num
                ' Day range is -7 to 999 when MemoryVersion is 22 or more, and -2 to 999
                ' otherwise.
                Case DAY_COL
                    If MemoryVersion >= 22 Then
                        m_objNumricMinMaxValue.MinValue = -7
                    Else
                        m_objNumricMinMaxValue.MinValue = -2
                    End If
                    m_objNumricMinMaxValue.MaxValue = 999
                Case TARGET_COL
                    ' Grid cells hold displayed values, so the fixed limits are converted with
                    ' TempToView. Row values such as the target are used as they are.
                    m_objNumricMinMaxValue.MinValue = TempToView(MIN_TEMP)
                    m_objNumricMinMaxValue.MaxValue = TempToView(MAX_TEMP)
                ' Example: with a row target of 24, heat and low alarm may range from
                ' TempToView(MIN_TEMP) up to 24.
                Case HEAT_COL, LOW_ALARM_COL
                    m_objNumricMinMaxValue.MinValue = TempToView(MIN_TEMP)
                    m_objNumricMinMaxValue.MaxValue = dt_table.Rows(row_num).Item(TARGET_COL)
                ' Tunnel and high alarm start at the row's target and end at TempToView(MAX_TEMP).
                Case TUNNEL_COL, HI_ALARM_COL
                    m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num).Item(TARGET_COL)
                    m_objNumricMinMaxValue.MaxValue = TempToView(MAX_TEMP)
                ' The tunnel high alarm may not go below that row's high alarm.
                Case TUN_HI_COL
                    m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num).Item(HI_ALARM_COL)
                    m_objNumricMinMaxValue.MaxValue = TempToView(MAX_TEMP)
                ' Floor-heat columns get the full temperature range, independent of the target.
                Case TUN_HI_COL + 1
                    m_objNumricMinMaxValue.MinValue = TempToView(MIN_TEMP)
                    m_objNumricMinMaxValue.MaxValue = TempToView(MAX_TEMP)
                Case TUN_HI_COL + 2
                    m_objNumricMinMaxValue.MinValue = TempToView(MIN_TEMP)
                    m_objNumricMinMaxValue.MaxValue = TempToView(MAX_TEMP)
            End Select
        Else
            ' Here HEAT_COL and TUNNEL_COL are 0, so column 0 matches the DAY_COL case first.
            ' Floor-heat columns have no case and return 0 for both limits.
            Select Case col_num
                Case DAY_COL
                    If MemoryVersion >= 22 Then
                        m_objNumricMinMaxValue.MinValue = -7
                    Else
                        m_objNumricMinMaxValue.MinValue = -2
                    End If
                    m_objNumricMinMaxValue.MaxValue = 999
                Case TARGET_COL
                    m_objNumricMinMaxValue.MinValue = TempToView(MIN_TEMP)
                    m_objNumricMinMaxValue.MaxValue = TempToView(MAX_TEMP)
                Case HEAT_COL, LOW_ALARM_COL
                    m_objNumricMinMaxValue.MinValue = TempToView(MIN_TEMP)
                    m_objNumricMinMaxValue.MaxValue = dt_table.Rows(row_num).Item(TARGET_COL)
                Case TUNNEL_COL, HI_ALARM_COL
                    m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num).Item(TARGET_COL)
                    m_objNumricMinMaxValue.MaxValue = TempToView(MAX_TEMP)
                Case TUN_HI_COL
                    m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num).Item(HI_ALARM_COL)
                    m_objNumricMinMaxValue.MaxValue = TempToView(MAX_TEMP)
            End Select
        End If

        Return m_objNumricMinMaxValue

    End Function
    ''' <summary>
    ''' Checks the validation.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <param name="row_num">The row number.</param>
    ''' <param name="col_num">The col number.</param>
    ''' <returns> CheckValidationResult</returns>
    ''' <remarks></remarks>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim minValue As Object = 0
        Dim maxValue As Object = 0

        ' Reset starts from the table as it was before the edit, so unchanged cells keep their old
        ' values in the result.
        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        'First check if we got a valid value
        If CheckDefaultValidation(value) <> DalnoMex.CheckValidErrorCodes.NoError Then
            Return m_objCheckValidationResult
        End If

        ' The row's target is read from the pre-edit table. It serves as the bound for heat,
        ' tunnel and alarm columns below.
        m_intTargetTemperatureForDay = Val(TableDataBeforeChange.Rows(row_num).Item(TARGET_COL))
        If col_num = DAY_COL Then
            If MemoryVersion >= 22 Then
                minValue = -7
            Else
                minValue = -2
            End If
            maxValue = 999
            ' Entering 0 as the day clears the whole row. Example: day 0 on row 3 sets every one
            ' of the m_intTableTotalColumns cells of row 3 to 0, both in the changes and in
            ' help_array.
            If value = 0 Then
                For index As Integer = 0 To m_intTableTotalColumns - 1
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(index) = 0
                    help_array(row_num, index) = 0
                Next
            ElseIf DalnoMex.Utilities.CheckMinMaxValue(value, minValue, maxValue) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(DAY_COL) = value
                help_array(row_num, DAY_COL) = value
            Else
                m_objCheckValidationResult.SetError(minValue, maxValue)
            End If
            Return m_objCheckValidationResult
        ElseIf col_num = TARGET_COL Then
            ' Going by the code, PRECISION mode runs CheckTargetValidationStandard, which adjusts
            ' only the alarm columns. Every other mode runs CheckTargetValidationPRECISION, which
            ' also adjusts heat and tunnel.
            If m_objProgramSetup.VentMode = DalnoMex.VentMode.PRECISION Then
                Return CheckTargetValidationStandard(value, row_num, col_num, TableDataBeforeChange)
            Else
                Return CheckTargetValidationPRECISION(value, row_num, col_num, TableDataBeforeChange)
            End If
        Else
            Select Case col_num
                ' Example: with a target of 22, an entered heat of 24 is outside
                ' TempToView(MIN_TEMP) to 22 and is rejected below.
                Case HEAT_COL, LOW_ALARM_COL
                    minValue = TempToView(MIN_TEMP)
                    maxValue = m_intTargetTemperatureForDay
                Case TUNNEL_COL, HI_ALARM_COL
                    minValue = m_intTargetTemperatureForDay
                    maxValue = TempToView(MAX_TEMP)
                ' The tunnel high cell is first written as the old value if the entry is below the
                ' high alarm, otherwise as the new value. The range check that follows still
                ' decides the final cell.
                Case TUN_HI_COL
                    minValue = TableDataBeforeChange.Rows(row_num).Item(HI_ALARM_COL)
                    maxValue = TempToView(MAX_TEMP)
                    If Val(value) < Val(TableDataBeforeChange.Rows(row_num).Item(HI_ALARM_COL)) Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = TableDataBeforeChange.Rows(row_num).Item(col_num)
                    Else
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    End If
                Case TUN_HI_COL + 1, TUN_HI_COL + 2
                    minValue = TempToView(MIN_TEMP)
                    maxValue = TempToView(MAX_TEMP)

            End Select
            ' An accepted value goes into both the changes and help_array. A rejected value raises
            ' the range error and puts the cell back to its help_array value. Columns matching no
            ' case keep 0 and 0 as bounds.
            If DalnoMex.Utilities.CheckMinMaxValue(value, minValue, maxValue) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                help_array(row_num, col_num) = value
            Else
                m_objCheckValidationResult.SetError(minValue, maxValue)
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
            Return m_objCheckValidationResult
        End If
    End Function

    ''' <summary>
    ''' Checks the new target against the full range, then moves alarms so they never lie on the
    ''' wrong side of it. Example: low alarm 18, high alarm 30, new target 16 sets low alarm to 16,
    ''' and a new target of 32 sets high alarm to 32. A rejected target is not restored from
    ''' help_array here.
    ''' </summary>
    Private Function CheckTargetValidationStandard(Value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim minValue As Object = 0
        Dim maxValue As Object = 0

        minValue = TempToView(MIN_TEMP)
        maxValue = TempToView(MAX_TEMP)
        If DalnoMex.Utilities.CheckMinMaxValue(Value, minValue, maxValue) Then
            m_intTargetTemperatureForDay = Val(Value)
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(TARGET_COL) = Value
            ' Comparisons use the pre-edit table, so each dependent column is tested against its
            ' value before this edit.
            If m_intTargetTemperatureForDay < Val(TableDataBeforeChange.Rows(row_num).Item(LOW_ALARM_COL)) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(LOW_ALARM_COL) = Value
                help_array(row_num, LOW_ALARM_COL) = Value
            End If
            If m_intTargetTemperatureForDay > Val(TableDataBeforeChange.Rows(row_num).Item(HI_ALARM_COL)) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(HI_ALARM_COL) = Value
                help_array(row_num, HI_ALARM_COL) = Value
            End If
            ' The target's help_array entry is written after any alarm columns it pulled along.
            help_array(row_num, col_num) = Value
        Else
            m_objCheckValidationResult.SetError(minValue, maxValue)
        End If
        Return m_objCheckValidationResult
    End Function
    ''' <summary>
    ''' Same range check as CheckTargetValidationStandard, but heat and tunnel also follow the
    ''' target. Example: heat 20, tunnel 26 and a new target of 19 set heat to 19, and a new target
    ''' of 27 sets tunnel to 27.
    ''' </summary>
    Private Function CheckTargetValidationPRECISION(Value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim minValue As Object = 0
        Dim maxValue As Object = 0

        minValue = TempToView(MIN_TEMP)
        maxValue = TempToView(MAX_TEMP)
        If DalnoMex.Utilities.CheckMinMaxValue(Value, minValue, maxValue) Then
            m_intTargetTemperatureForDay = Val(Value)
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(TARGET_COL) = Value
            ' Heat is lowered to the target only when the target drops below it, so a lower heat
            ' value is kept.
            If m_intTargetTemperatureForDay < Val(TableDataBeforeChange.Rows(row_num).Item(HEAT_COL)) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(HEAT_COL) = Value
                help_array(row_num, HEAT_COL) = Value
            End If
            If m_intTargetTemperatureForDay > Val(TableDataBeforeChange.Rows(row_num).Item(TUNNEL_COL)) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(TUNNEL_COL) = Value
                help_array(row_num, TUNNEL_COL) = Value
            End If
            ' The alarms are then adjusted the same way as in CheckTargetValidationStandard.
            If m_intTargetTemperatureForDay < Val(TableDataBeforeChange.Rows(row_num).Item(LOW_ALARM_COL)) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(LOW_ALARM_COL) = Value
                help_array(row_num, LOW_ALARM_COL) = Value
            End If
            If m_intTargetTemperatureForDay > Val(TableDataBeforeChange.Rows(row_num).Item(HI_ALARM_COL)) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(HI_ALARM_COL) = Value
                help_array(row_num, HI_ALARM_COL) = Value
            End If
            ' help_array keeps the accepted target only when the range check passed.
            help_array(row_num, col_num) = Value
        Else
            m_objCheckValidationResult.SetError(minValue, maxValue)
        End If
        Return m_objCheckValidationResult
    End Function

End Class
