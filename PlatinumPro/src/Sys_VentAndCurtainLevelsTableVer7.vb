''' <summary>
''' Maps one controller record of vent-stage, curtain and attic settings, plus a zone-inlet block,
''' between a byte buffer and an editable grid. InitializeTable must run before anything else: it
''' sets the vent count (4 for the listed PLATINUM_PLUS_PRO types, 2 otherwise), sizes the inlet day
''' and level arrays, builds the attic stop fan id list and computes the record size. CopyData then
''' moves the zone-inlet fields and the curtain fields through conv_buf in one fixed order, in
''' either direction. The vent mode picks the grid path: precision mode fills and reads unnamed
''' value rows, while standard mode writes rows carrying their own field names. GetMinMaxValue and
''' CheckValidation find each row by the field name before the first dot in column 0, then either
''' accept the value, check it against a fixed range or take attic temperature bounds from the
''' partner attic row.
''' </summary>
Public Class Sys_VentAndCurtainLevelsTableVer7
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Zone-inlet settings. CopyZoneInletData puts all eight fields into the record ahead of the
    ''' curtain fields, and only layer precision grids show and edit them (NumStepsToCalib is never
    ''' shown).
    ''' </summary>
    Public m_structZoneInletSet As StructZoneInletSet
    ''' <summary>
    ''' Declared without As, so VB types this field as Object and every member access on it is
    ''' resolved at run time. Until InitializeTable replaces it, it holds a structure built without
    ''' the Vent constructor, so its Inlet2 arrays are Nothing.
    ''' </summary>
    Private m_structSysCurtain = New Sys_CurtainsSetup
    ''' <summary>
    ''' Attic stop fan ids: the NONE id first, then tunnel fans, then exhaust fans, rebuilt by
    ''' InitializeTable. FanIdFromKeyName searches it in this order.
    ''' </summary>
    Private m_listFans As New List(Of Integer)
    Public Property StepSize() As Byte
        Get
            Return m_structSysCurtain.[Step_Size]
        End Get
        Set(ByVal value As Byte)
            m_structSysCurtain.[Step_Size] = value
        End Set
    End Property

    Public Property StageDelay() As Byte
        Get
            Return m_structSysCurtain.[Stage_Delay]
        End Get
        Set(ByVal value As Byte)
            m_structSysCurtain.[Stage_Delay] = value
        End Set
    End Property

    Public Property CurtRelayLock() As Byte
        Get
            Return m_structSysCurtain.Curt_Relay_Lock
        End Get
        Set(ByVal value As Byte)
            m_structSysCurtain.Curt_Relay_Lock = value
        End Set
    End Property

    Public Property AtticToLevel() As Byte
        Get
            Return m_structSysCurtain.Attic_To_Level
        End Get
        Set(ByVal value As Byte)
            m_structSysCurtain.[Attic_To_Level] = value
        End Set
    End Property
    ''' <summary>
    ''' Index must fall within 0 to m_intTotalVent - 1, and InitializeTable must already have run,
    ''' because the array exists only after that.
    ''' </summary>
    Public Property Inlet2Level(Index) As Byte
        Get
            Return m_structSysCurtain.Inlet2_Level(Index)
        End Get
        Set(ByVal value As Byte)
            m_structSysCurtain.Inlet2_Level(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' Same index range and precondition as Inlet2Level; the day and level at one index form one
    ''' stage pair in the precision grid.
    ''' </summary>
    Public Property Inlet2Day(Index) As Int16
        Get
            Return m_structSysCurtain.Inlet2_Day(Index)
        End Get
        Set(ByVal value As Int16)
            m_structSysCurtain.Inlet2_Day(Index) = value
        End Set
    End Property
    Public Property CurtStopFan() As Int16
        Get
            Return m_structSysCurtain.Curt_Stop_Fan
        End Get
        Set(ByVal value As Int16)
            m_structSysCurtain.Curt_Stop_Fan = value
        End Set
    End Property
    Public Property AtticFromTime() As Int16
        Get
            Return m_structSysCurtain.[Attic_From_Time]
        End Get
        Set(ByVal value As Int16)
            m_structSysCurtain.[Attic_From_Time] = value
        End Set
    End Property
    Public Property AtticToTime() As Int16
        Get
            Return m_structSysCurtain.[Attic_To_Time]
        End Get
        Set(ByVal value As Int16)
            m_structSysCurtain.[Attic_To_Time] = value
        End Set
    End Property
    Public Property AtticMinTemp() As Single
        Get
            Return m_structSysCurtain.[Attic_Min_Temp]
        End Get
        Set(ByVal value As Single)
            m_structSysCurtain.[Attic_Min_Temp] = value
        End Set
    End Property
    Public Property AtticMaxTemp() As Single
        Get
            Return m_structSysCurtain.[Attic_Max_Temp]
        End Get
        Set(ByVal value As Single)
            m_structSysCurtain.[Attic_Max_Temp] = value
        End Set
    End Property
    ''' <summary>
    ''' Holds a device id from the groups manager, not a fan number. GetAtticStopFanDeviceString
    ''' turns it into a number, and the standard grid shows it as a group key name.
    ''' </summary>
    Public Property AtticStopFanNew() As Integer
        Get
            Return m_structSysCurtain.[Attic_Stop_Fan_New]
        End Get
        Set(ByVal value As Integer)
            m_structSysCurtain.[Attic_Stop_Fan_New] = value
        End Set
    End Property
    Public Property TempChoice() As Byte
        Get
            Return m_structSysCurtain.[Temp_Choice]
        End Get
        Set(ByVal value As Byte)
            m_structSysCurtain.[Temp_Choice] = value
        End Set
    End Property

    ''' <summary>
    ''' This property and MotorDelay read and write the zone-inlet block, not the curtain structure.
    ''' </summary>
    Public Property AbsMinPosition() As Byte
        Get
            Return m_structZoneInletSet.AbsMinPosition
        End Get
        Set(ByVal value As Byte)
            m_structZoneInletSet.AbsMinPosition = value
        End Set
    End Property

    Public Property MotorDelay() As UInteger
        Get
            Return m_structZoneInletSet.MotorDelay
        End Get
        Set(ByVal value As UInteger)
            m_structZoneInletSet.MotorDelay = value
        End Set
    End Property

    Protected m_strCurtainsTunnelStepDisplayString As String
    ''' <summary>
    ''' Vent stage count, 4 or 2, set in InitializeTable. The Inlet2 arrays get this many slots,
    ''' while the record and the grid use one fewer.
    ''' </summary>
    Private m_intTotalVent As Byte


    ''' <summary>
    ''' The order of fields in the record is the call sequence in CopyDataVer7, not this declaration
    ''' order; here the field declarations only drive sizeof in InitializeTable.
    ''' </summary>
    Structure Sys_CurtainsSetup
        Dim Attic_Min_Temp As Single
        Dim Attic_Max_Temp As Single
        Dim Attic_Stop_Fan_New As Integer
        Dim Inlet2_Day() As Int16
        Dim Curt_Stop_Fan As Int16
        Dim Attic_From_Time As Int16
        Dim Attic_To_Time As Int16
        Dim Step_Size As Byte 'the "electric" power that the curtains motor is draw (0,1 to 1Amp)
        Dim Stage_Delay As Byte
        Dim Curt_Relay_Lock As Byte
        Dim Attic_To_Level As Byte
        Dim Inlet2_Level() As Byte
        Dim Temp_Choice As Byte
        ' Not in the version 7 record, so CopyDataVer7 leaves them out; the standard grid shows and
        ' keeps them here only.
        Dim Inlet2_Calib As Byte
        Dim Power_Up_Calib As Byte

        ''' <summary>
        ''' ReDim takes an upper bound, so Vent = 3 gives four slots (0 to 3). InitializeTable
        ''' passes m_intTotalVent - 1, so each array ends up with m_intTotalVent slots.
        ''' </summary>
        Public Sub New(ByVal Vent As Int16)
            ReDim Inlet2_Day(Vent)
            ReDim Inlet2_Level(Vent)
        End Sub
    End Structure

    ''' <summary>
    ''' Goes into the record before the curtain structure. Hysteresis is shown through DiffToView
    ''' and stored through DiffToTransmit, so it is treated as a temperature difference rather than
    ''' an absolute temperature.
    ''' </summary>
    Structure StructZoneInletSet
        Dim Hysteresis As Single
        Dim IsByPosition As Byte
        Dim Compensation As Byte
        Dim CompensationDelay As Byte
        Dim MaxCompnsationOpening As Byte
        Dim NumStepsToCalib As Byte
        Dim AbsMinPosition As Byte
        Dim MotorDelay As UInteger
    End Structure

    ''' <summary>
    ''' Sets only the command id and table flags. The vent count, the arrays, the fan list and the
    ''' record size stay unset until InitializeTable runs.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 110
        _ShowColumnsHeader = False
        m_boolReadTableSizeFromController = True
        m_strTableName = ""

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                          Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim tunnelFansID As List(Of Integer)
        Dim exhaustFansID As List(Of Integer)
        ' These PRO types get four vent stages. PLATINUM_PLUS_PRO_BROILER_STANDARD is in this list
        ' but not in the lists in PrepareMDT, UpdateCurtainSetInGrid and
        ' UpdateTunnelCurtainsStruct, so it falls into their Case Else branches.
        Select Case m_enumPlatinumType
            Case DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, _
            DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_STANDARD, _
            DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, _
            DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYER_PRECISION, _
            DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION, _
            DalnoMex.ControllerType.PLATINUM_PLUS_PRO_PIGS_PRECISION, _
            DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYERS_STANDARD, _
            DalnoMex.ControllerType.PLATINUM_PLUS_PRO_PIGS_STANDARD
                m_intTotalVent = 4

            Case Else
                m_intTotalVent = 2

        End Select
        ' Clearing first keeps repeated initialization from stacking duplicate ids. NONE goes in
        ' first so that a key-name search reaches it before any device.
        m_listFans.Clear()
        m_listFans.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID)
        ' Tunnel fans are added before exhaust fans; FanIdFromKeyName returns the first match, so
        ' this order decides which id wins when two devices share a key name.
        tunnelFansID = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", CType(1, DalnoMex.TypeOfIO), True))
        For i As Integer = 0 To tunnelFansID.Count - 1
            m_listFans.Add(tunnelFansID(i))
        Next

        exhaustFansID = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", CType(1, DalnoMex.TypeOfIO), True))
        For i As Integer = 0 To exhaustFansID.Count - 1
            m_listFans.Add(exhaustFansID(i))
        Next
        ' Replaces the whole structure, which discards any values loaded earlier. It must come
        ' before sizeof, so that the size is measured on the structure with its arrays allocated.
        m_structSysCurtain = New Sys_CurtainsSetup(m_intTotalVent - 1)
        ' The record size is the sum of both structure sizes and is also used as the whole table
        ' size, so the table holds exactly one record.
        m_intRecordSize = DalnoMex.Utilities.sizeof(m_structSysCurtain)
        m_intRecordSize += DalnoMex.Utilities.sizeof(m_structZoneInletSet)

        m_intTotalTableDataSize = m_intRecordSize
        m_strCurtainsTunnelStepDisplayString = "Sys_CurtainsSetup_Struct.Curtain_Step"

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Five columns in total, with only the first two displayed. The standard grid writes
        ' columns 1 to 3: the value, the field name and the row's own number.
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The direction must be stored first, because CopyZoneInletData reads it from this field
        ' rather than from a parameter.
        m_enumDataDirection = data_direction
        CopyDataVer7(data_direction)
    End Sub

    Protected Sub CopyDataVer7(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        ' Offsets into conv_buf start at 1. Every ElementConverterA call shares this ByRef index,
        ' so the order of the calls below is the record layout, and moving any of them changes the
        ' bytes exchanged with the controller.
        index = 1
        ' The zone-inlet block comes first in the record, and it advances index before the first
        ' curtain field.
        CopyZoneInletData(index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.[Attic_Min_Temp], data_direction, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.[Attic_Max_Temp], data_direction, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.[Attic_Stop_Fan_New], data_direction, index)
        ' The loop runs from 0 to m_intTotalVent - 2. With 4 vents, slots 0, 1 and 2 of Inlet2_Day
        ' are exchanged and slot 3 is not; with 2 vents, only slot 0 is.
        For Counter As Byte = 0 To m_intTotalVent - 2
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Day(Counter), data_direction, index)
        Next
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.[Curt_Stop_Fan], data_direction, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.[Attic_From_Time], data_direction, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.[Attic_To_Time], data_direction, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Step_Size, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Stage_Delay, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Relay_Lock, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Level, data_direction, index)

        ' Levels use the same count but come after Attic_To_Level, so the record holds all the
        ' days and then all the levels, while the grid shows them as day/level pairs.
        For Counter As Byte = 0 To m_intTotalVent - 2
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Level(Counter), data_direction, index)
        Next

        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structSysCurtain.[Temp_Choice], data_direction, index)
    End Sub

    ''' <summary>
    ''' Converts the eight zone-inlet fields from Hysteresis to MotorDelay, in declaration order. It
    ''' takes the direction from m_enumDataDirection, so it is correct only when reached through
    ''' CopyData.
    ''' </summary>
    Private Sub CopyZoneInletData(ByRef index As Integer)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.Hysteresis, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.IsByPosition, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.Compensation, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.CompensationDelay, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.MaxCompnsationOpening, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.NumStepsToCalib, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.AbsMinPosition, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.MotorDelay, m_enumDataDirection, index)
    End Sub

    Public Overloads Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        ' UpdateStruct applies the same vent-mode test, so a grid filled by one path is read back
        ' by the matching path.
        If Me.m_enumVentMode = DalnoMex.VentMode.Precision Then
            ConvertDataPrecision(dg_table)
        Else
            ConvertDataStandard(dg_table)
        End If

    End Sub
    Protected Overridable Sub ConvertDataPrecision(ByRef dg_table As DalnoMex.datagridTable)
        Dim table_row_num As Integer
        Dim combo_row_index As Integer
        Dim header_row_index As Integer
        Dim tunnel_fans_index As Integer

        table_row_num = 0
        combo_row_index = 0
        header_row_index = 0
        tunnel_fans_index = 0

        ' Row, combo, header and decimal counters start at 0 and are passed ByRef. After the fill,
        ' row_num equals the number of rows added.
        UpdateCurtainSetInGrid(dg_table, table_row_num, combo_row_index, header_row_index, tunnel_fans_index)

        ' If rows are added to or removed from UpdateCurtainSetInGrid, this count follows
        ' automatically, because it is taken from the counter after the fill.
        m_intTableTotalRows = table_row_num    'set the total record available for this table
        ' help_array is built from the filled grid. CheckValidation writes accepted values into it
        ' and restores rejected cells from it.
        UpdateHelpArray(dg_table)
    End Sub

    Protected Overridable Sub ConvertDataStandard(ByRef dg_table As DalnoMex.datagridTable)
        Dim table_row_num As Integer
        Dim combo_row_index As Integer
        Dim header_row_index As Integer
        Dim tunnel_fans_index As Integer

        table_row_num = 0
        combo_row_index = 0
        header_row_index = 0
        tunnel_fans_index = 0

        ' Same counter handling as ConvertDataPrecision, but with the named-row layout of the
        ' standard grid.
        UpdateCurtainSetInGridStandard(dg_table, table_row_num, combo_row_index, header_row_index, tunnel_fans_index)

        m_intTableTotalRows = table_row_num    'set the total record available for this table
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Adds a spacer row, two calibration rows, another spacer, then six attic rows. Each data row
    ''' gets its value in column 1, its field name in column 2 and its own row number in column 3.
    ''' UpdateStructStandard reads every value by name except the stop fan, which it reads at a
    ''' fixed row.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGridStandard(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        'Insert the data of the Sys_CurtainsSetup structure
        With dg_table
            ' The spacer row gets an empty value and no field name, so name lookups never match
            ' it.
            .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = ""
            .AddRow() : .Item(row_num, 1, -1) = m_structSysCurtain.Inlet2_Calib : .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Inlet2_Calib" : .Item(row_num, 3, -1) = DalnoMex.Utilities.increase(row_num)
            ' Shown through LANG_KEY_YES_NO, but UpdateStructStandard reads the raw cell back
            ' through CByte.
            .AddRow() : .Item(row_num, 1, -1) = DalnoMex.Utilities.LANG_KEY_YES_NO(m_structSysCurtain.Power_Up_Calib) : .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Power_Up_Calib" : .Item(row_num, 3, -1) = DalnoMex.Utilities.increase(row_num)


            .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = ""
            ' Temperatures are shown through TempToView and the times through FromNumToTime;
            ' UpdateStructStandard applies TempToTransmit and FromTimeToNum on the way back.
            .AddRow() : .Item(row_num, 1, -1) = TempToView(m_structSysCurtain.[Attic_Min_Temp], False) : .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.AtticMinTemp_STD" : .Item(row_num, 3, -1) = DalnoMex.Utilities.increase(row_num)
            .AddRow() : .Item(row_num, 1, -1) = TempToView(m_structSysCurtain.[Attic_Max_Temp], False) : .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.AtticMaxTemp_STD" : .Item(row_num, 3, -1) = DalnoMex.Utilities.increase(row_num)
            .AddRow() : .Item(row_num, 1, -1) = DalnoMex.Utilities.FromNumToTime(m_structSysCurtain.[Attic_From_Time]) : .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_From_Time_STD" : .Item(row_num, 3, -1) = DalnoMex.Utilities.increase(row_num)
            .AddRow() : .Item(row_num, 1, -1) = DalnoMex.Utilities.FromNumToTime(m_structSysCurtain.[Attic_To_Time]) : .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_To_Time_STD" : .Item(row_num, 3, -1) = DalnoMex.Utilities.increase(row_num)
            ' The stored id is shown as its group key name. This must stay the ninth row added,
            ' because UpdateStructStandard reads row 8 directly and maps the name back to an id
            ' through FanIdFromKeyName.
            .AddRow() : .Item(row_num, 1, -1) = m_objDevicesGroupsManager.GroupKeyName(m_structSysCurtain.[Attic_Stop_Fan_New]) : .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD" : .Item(row_num, 3, -1) = DalnoMex.Utilities.increase(row_num)
        End With
    End Sub

    ''' <summary>
    ''' Removes grid definition rows that this record does not fill for the current controller: the
    ''' three calibration rows always, and the third and fourth day/level rows for types outside the
    ''' list below.
    ''' </summary>
    Public Overloads Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean

        Try
            Me.RemoveRowMDTByFieldName("SysParVer7_Curts_NumStepsCurtsCalibratio")
            Me.RemoveRowMDTByFieldName("SysParVer7_Curts_NumStepsVentCalibration")
            Me.RemoveRowMDTByFieldName("SysParVer7_Curts_VentCalobratePowerUp")


            ' Types in this list keep every day/level row; the branch is empty on purpose, so only
            ' Case Else removes rows.
            Select Case m_enumPlatinumType
                Case DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, _
                     DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, _
                     DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYER_PRECISION, _
                     DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION, _
                     DalnoMex.ControllerType.PLATINUM_PLUS_PRO_PIGS_PRECISION, _
                     DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYERS_STANDARD, _
                     DalnoMex.ControllerType.PLATINUM_PLUS_PRO_PIGS_STANDARD

                ' These types show only the second day and level, which matches the single pair
                ' written by UpdateCurtainSetInGrid and read by UpdateTunnelCurtainsStruct.
                Case Else
                    Me.RemoveRowMDTByFieldName("SysParVer7_Curts_ThirdDay")
                    Me.RemoveRowMDTByFieldName("SysParVer7_Curts_ThirdLevel")
                    Me.RemoveRowMDTByFieldName("SysParVer7_Curts_ForthDay")
                    Me.RemoveRowMDTByFieldName("SysParVer7_Curts_ForthLevel")
            End Select

            Return True
        Catch ex As Exception
            ' Any failure is logged to the error file and reported as False instead of being
            ' thrown to the caller.
            DalnoMex.Utilities.WriteErrorToFile("Vent & Curtain Levels", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, CType(0, DalnoMex.RNBL_ERRORS_CODES), Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' An id of 0 or below maps to number 0; otherwise the groups manager converts the id to a
    ''' device number. GetRelayLanguageString renders that number the same way
    ''' SetAtticStopFanDeviceCombo renders its entries.
    ''' </summary>
    Protected Overridable Function GetAtticStopFanDeviceString() As String
        Dim FanNumber As UInt32 = 0
        If m_structSysCurtain.[Attic_Stop_Fan_New] > 0 Then
            FanNumber = m_objDevicesGroupsManager.DeviceNumber(m_structSysCurtain.[Attic_Stop_Fan_New])
        End If
        Return GetRelayLanguageString(FanNumber)
    End Function
    ''' <summary>
    ''' Writes values into column 1 only, by position, with no field names.
    ''' UpdateTunnelCurtainsStruct reads them back by name, so the row order here must match the
    ''' names the grid assigns to these rows.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        'Insert the data of the Sys_CurtainsSetup structure
        With dg_table
            Select Case m_enumPlatinumType
                Case DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, _
                    DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, _
                    DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYER_PRECISION, _
                    DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION, _
                    DalnoMex.ControllerType.PLATINUM_PLUS_PRO_PIGS_PRECISION, _
                    DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYERS_STANDARD, _
                    DalnoMex.ControllerType.PLATINUM_PLUS_PRO_PIGS_STANDARD

                    ' Four-vent types show three day/level pairs from Inlet2 slots 0 to 2, the
                    ' same slots CopyDataVer7 exchanges.
                    .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structSysCurtain.Inlet2_Day(0)
                    .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structSysCurtain.Inlet2_Level(0)

                    .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structSysCurtain.Inlet2_Day(1)
                    .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structSysCurtain.Inlet2_Level(1)

                    .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structSysCurtain.Inlet2_Day(2)
                    .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structSysCurtain.Inlet2_Level(2)

                Case Else
                    ' Two-vent types show only slot 0.
                    .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structSysCurtain.Inlet2_Day(0)
                    .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structSysCurtain.Inlet2_Level(0)

            End Select

            ' Attic rows in order: minimum temperature, target level, from time, to time and
            ' maximum temperature. Attic_Stop_Fan_New, Curt_Stop_Fan, Step_Size, Stage_Delay,
            ' Curt_Relay_Lock and Temp_Choice have no row here, so a precision-mode edit leaves
            ' them as loaded.
            .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = TempToView(m_structSysCurtain.[Attic_Min_Temp], False)
            .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structSysCurtain.[Attic_To_Level]
            .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = DalnoMex.Utilities.FromNumToTime(m_structSysCurtain.[Attic_From_Time])
            .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = DalnoMex.Utilities.FromNumToTime(m_structSysCurtain.[Attic_To_Time])
            .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = TempToView(m_structSysCurtain.[Attic_Max_Temp], False)
            ' PRO layer precision and PLATINUM_PLUS_LAYERS_PRECISION get seven extra zone-inlet
            ' rows. UpdateTunnelCurtainsStruct checks the same condition before reading them back.
            If m_enumPlatinumType = DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYER_PRECISION Or m_enumPlatinumType = DalnoMex.ControllerType.PLATINUM_PLUS_LAYERS_PRECISION Then
                ' The operation mode comes from ZoneInletOpMode rather than straight from
                ' IsByPosition, and it is read back into IsByPosition from the row named
                ' SysParVer7_ZoneInlet_OperationMode.
                .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = CInt(ZoneInletOpMode)
                .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structZoneInletSet.Compensation
                .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structZoneInletSet.CompensationDelay
                .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structZoneInletSet.MaxCompnsationOpening
                ' Hysteresis is shown as a difference through DiffToView, the inverse of
                ' DiffToTransmit in UpdateTunnelCurtainsStruct.
                .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = DiffToView(m_structZoneInletSet.Hysteresis)
                .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structZoneInletSet.AbsMinPosition
                .AddRow() : .Item(DalnoMex.Utilities.increase(row_num), 1, -1) = m_structZoneInletSet.MotorDelay
            End If


        End With

    End Sub

    Public Overloads Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Chooses the reader that matches the grid layout chosen by
        ' ConvertDataFromStructureToDataTable.
        If Me.m_enumVentMode = DalnoMex.VentMode.Precision Then
            UpdateTunnelCurtainsStruct(dg_table)
        Else
            UpdateStructStandard(dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Every value is found by field name, so the row order does not matter here. CShort and CByte
    ''' raise an exception on text that is not numeric or out of range, for example a level above
    ''' 255.
    ''' </summary>
    Protected Overridable Sub UpdateTunnelCurtainsStruct(ByVal dg_table As DalnoMex.datagridTable)
        Select Case m_enumPlatinumType
            Case DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, _
                              DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, _
                              DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYER_PRECISION, _
                              DalnoMex.ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION, _
                              DalnoMex.ControllerType.PLATINUM_PLUS_PRO_PIGS_PRECISION, _
                              DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYERS_STANDARD, _
                              DalnoMex.ControllerType.PLATINUM_PLUS_PRO_PIGS_STANDARD

                ' Grid names are shifted by one from the slots: SecDay/SecLevel fill slot 0,
                ' ThirdDay/ThirdLevel fill slot 1 and ForthDay/ForthLevel fill slot 2.
                m_structSysCurtain.[Inlet2_Day](0) = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_SecDay", 0, 0, Nothing))
                m_structSysCurtain.[Inlet2_Level](0) = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_SecLevel", 0, 0, Nothing))

                m_structSysCurtain.[Inlet2_Day](1) = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_ThirdDay", 0, 0, Nothing))
                m_structSysCurtain.[Inlet2_Level](1) = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_ThirdLevel", 0, 0, Nothing))

                m_structSysCurtain.[Inlet2_Day](2) = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_ForthDay", 0, 0, Nothing))
                m_structSysCurtain.[Inlet2_Level](2) = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_ForthLevel", 0, 0, Nothing))

            Case Else
                ' Two-vent types read only slot 0; the other slots keep their loaded values.
                m_structSysCurtain.[Inlet2_Day](0) = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_SecDay", 0, 0, Nothing))
                m_structSysCurtain.[Inlet2_Level](0) = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_SecLevel", 0, 0, Nothing))

        End Select

        ' The attic fields are converted back with TempToTransmit and FromTimeToNum, the reverse
        ' of the display conversions. The stop fan is not read in this mode.
        m_structSysCurtain.Attic_Min_Temp = TempToTransmit(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Att_MinAtticTempOperate", 0, 0, Nothing))
        m_structSysCurtain.Attic_To_Level = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Att_OperateToLevel", 0, 0, Nothing))
        m_structSysCurtain.Attic_From_Time = DalnoMex.Utilities.FromTimeToNum(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Att_OperateFromTime", 0, 0, Nothing))
        m_structSysCurtain.Attic_To_Time = DalnoMex.Utilities.FromTimeToNum(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_AttOperateToTime", 0, 0, Nothing))
        m_structSysCurtain.Attic_Max_Temp = TempToTransmit(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Att_MaxTempDisAttic", 0, 0, Nothing))


        ' Same condition as the display side, so the zone-inlet rows are read only when they were
        ' written.
        If m_enumPlatinumType = DalnoMex.ControllerType.PLATINUM_PLUS_PRO_LAYER_PRECISION Or m_enumPlatinumType = DalnoMex.ControllerType.PLATINUM_PLUS_LAYERS_PRECISION Then
            m_structZoneInletSet.Compensation = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_ZoneInlet_Compensation", 0, 0, Nothing)
            m_structZoneInletSet.CompensationDelay = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_ZoneInlet_CompensationDelay", 0, 0, Nothing)
            m_structZoneInletSet.Hysteresis = DiffToTransmit(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_ZoneInlet_Hysteresis", 0, 0, Nothing))
            m_structZoneInletSet.MaxCompnsationOpening = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_ZoneInlet_MaxCompnsationOpening", 0, 0, Nothing)
            ' Takes the raw cell found by row name instead of going through
            ' GetValueFromGridByName, so the operation mode value stored is whatever that cell
            ' holds.
            m_structZoneInletSet.IsByPosition = dg_table.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "SysParVer7_ZoneInlet_OperationMode", 0, Nothing), 1, -1)
            m_structZoneInletSet.AbsMinPosition = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_ZoneInlet_AbsMinPosition", 0, 0, Nothing)
            m_structZoneInletSet.MotorDelay = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysParVer7_ZoneInlet_MotorDelay", 0, 0, Nothing)


        End If


    End Sub

    ''' <summary>
    ''' Reads back the standard grid written by UpdateCurtainSetInGridStandard, each value by name
    ''' except the stop fan.
    ''' </summary>
    Private Sub UpdateStructStandard(dg_table As DalnoMex.datagridTable)
        m_structSysCurtain.[Inlet2_Calib] = CByte(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "SysPar_Curts_NumStepsCurtsCalibration", 0, 0, Nothing))
        m_structSysCurtain.[Power_Up_Calib] = CByte(dg_table.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Power_Up_Calib", 0, Nothing), 1, -1))
        m_structSysCurtain.[Attic_Min_Temp] = TempToTransmit(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp_STD", 0, 0, Nothing))
        m_structSysCurtain.[Attic_Max_Temp] = TempToTransmit(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMaxTemp_STD", 0, 0, Nothing))
        m_structSysCurtain.[Attic_From_Time] = DalnoMex.Utilities.FromTimeToNum(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time_STD", 0, 0, Nothing))
        m_structSysCurtain.[Attic_To_Time] = DalnoMex.Utilities.FromTimeToNum(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time_STD", 0, 0, Nothing))
        ' Row 8 is the stop fan row, the ninth row added by UpdateCurtainSetInGridStandard. Any
        ' row inserted above it there requires changing this index.
        m_structSysCurtain.[Attic_Stop_Fan_New] = FanIdFromKeyName(dg_table.Item(8, 1, -1))
    End Sub

    ''' <summary>
    ''' Compares key names as strings and returns the first id in m_listFans whose group key name
    ''' matches. If nothing matches, it returns the id already stored, so unrecognised text leaves
    ''' the setting unchanged. Example: with list [NONE, 12, 20] and text matching id 20's key name,
    ''' the result is 20.
    ''' </summary>
    Private Function FanIdFromKeyName(ByVal keyName As Object) As Integer
        For Each id As Integer In m_listFans
            If CStr(m_objDevicesGroupsManager.GroupKeyName(id)) = CStr(keyName) Then Return id
        Next
        Return m_structSysCurtain.[Attic_Stop_Fan_New]
    End Function

    ''' <summary>
    ''' Builds the stop fan choices by repeated assignment to ComboCellList, starting with the entry
    ''' for number 0.
    ''' </summary>
    Protected Overridable Sub SetAtticStopFanDeviceCombo(ByVal AtticStopFanRow As Integer, ByRef dg_display As DalnoMex.datagridDisplay)
        Dim j As UInt32
        Dim AtticDeviceMaxNum As UInt32
        dg_display.ComboCellList(AtticStopFanRow, 1) = GetRelayLanguageString(0)
        ' The upper bound is the sum of the two group maxima. For example, 4 exhaust and 2 tunnel
        ' fans give entries for numbers 0 to 6, seven in all.
        AtticDeviceMaxNum = m_objDevicesGroupsManager.MaxDevicesInGroup("ExhaustFan", CType(1, DalnoMex.TypeOfIO)) + m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelFan", CType(1, DalnoMex.TypeOfIO))
        For j = 1 To AtticDeviceMaxNum
            dg_display.ComboCellList(AtticStopFanRow, 1) = GetRelayLanguageString(j)
        Next
    End Sub

    'check min and max value
    Public Overrides Overloads Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        Dim maxValue = New Object
        Dim minValue = New Object
        ' Both bounds default to 0, which any name outside the Select below returns.
        maxValue = 0
        minValue = 0

        m_objNumricMinMaxValue.MaxValue = maxValue
        m_objNumricMinMaxValue.MinValue = minValue
        m_objNumricMinMaxValue.Message = ""

        ' Works on a copy, so the caller's table is not touched by this lookup.
        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.ValidSuccess
        m_objCheckValidationResult.ErrorMsg = ""

        ' The key is the text before the first dot in column 0. For example,
        ' "SysParVer7_ZoneInlet_Hysteresis.x" gives "SysParVer7_ZoneInlet_Hysteresis", and a name
        ' with no dot is used whole.
        Select Case m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0).ToString.Split(".")(0)
            Case "SysParVer7_Att_MinAtticTempOperate"
                ' The attic cases replace the shared object with the one the helper builds, and
                ' that object is what gets returned.
                m_objNumricMinMaxValue = GetAtticMinTempBoundaries(dt_table)
            Case "SysParVer7_Att_MaxTempDisAttic"
                m_objNumricMinMaxValue = GetAtticMaxTempBoundaries(dt_table)
            Case "SysParVer7_ZoneInlet_Hysteresis", "SysPar_ZoneInlet_Temperature"
                ' The hysteresis range 0.2 to 2.8 passes through DiffToView, so it is expressed in
                ' the difference unit the view uses.
                m_objNumricMinMaxValue.MinValue = DiffToView(0.2)
                m_objNumricMinMaxValue.MaxValue = DiffToView(2.8)
            Case "SysParVer7_ZoneInlet_AbsMinPosition"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 100
            Case "SysParVer7_ZoneInlet_MotorDelay"
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 10
            Case "SysPar_Att_MinAtticTempOperate"
                m_objNumricMinMaxValue = GetAtticMinTempOperateBoundaries(dt_table)
            Case "SysPar_Att_MaxTempDisAttic"
                m_objNumricMinMaxValue = GetAtticMaxTempDisAtticBoundaries(dt_table)
            Case "SysPar_Curts_Close_Below_Out_Temp"
                m_objNumricMinMaxValue.MinValue = TempToView(-20, False) '-20 is always default value in old
                m_objNumricMinMaxValue.MaxValue = TempToView(50, False) ' 50 is always default value in old

            Case Else
                'No fields in the system parameters are related to the others
        End Select
        Return m_objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' The lower bound is -40 through TempToView. The upper bound comes from column 1 of the
    ''' current SysPar_Att_MaxTempDisAttic row, so the minimum can never be set above the maximum.
    ''' </summary>
    Private Function GetAtticMinTempOperateBoundaries(ByVal dt_table As DataTable) As DalnoMex.NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New DalnoMex.NumricMinMaxValueObject

        objNumricMinMaxValue.MinValue = TempToView(-40, False)
        ' LIKE with no wildcards matches the exact name. FirstOrDefault gives Nothing when no row
        ' has that name, and the code then throws.
        Dim filterString As String = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_Att_MaxTempDisAttic")
        Dim row As DataRow = (From c In dt_table.Select(filterString)).FirstOrDefault()
        If row Is Nothing Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MinAtticTempOperate field in the data table.")
        End If

        ' In standard mode the minimum must stay DiffToView(0.5) below the maximum. For example, a
        ' maximum of 30 and a difference of 0.5 in view units cap the minimum at 29.5.
        If m_enumVentMode = DalnoMex.VentMode.Standard Then
            objNumricMinMaxValue.MaxValue = row(1) - DiffToView(0.5)
        Else
            objNumricMinMaxValue.MaxValue = row(1)
        End If
        Return objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Version 7 counterpart of GetAtticMinTempOperateBoundaries: the same -40 floor, but the upper
    ''' bound is the maximum row's value itself, with no gap in any mode.
    ''' </summary>
    Private Function GetAtticMinTempBoundaries(ByVal dt_table As DataTable) As DalnoMex.NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New DalnoMex.NumricMinMaxValueObject

        objNumricMinMaxValue.MinValue = TempToView(-40, False)
        Dim filterString As String = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysParVer7_Att_MaxTempDisAttic")
        Dim row As DataRow = (From c In dt_table.Select(filterString)).FirstOrDefault()
        If row Is Nothing Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MaxTempDisAttic field in the data table.")
        End If

        objNumricMinMaxValue.MaxValue = row(1)
        Return objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' The lower bound is the current value of the minimum attic row, and the upper bound is 70
    ''' through TempToView, so the maximum cannot drop below the minimum.
    ''' </summary>
    Private Function GetAtticMaxTempBoundaries(ByVal dt_table As DataTable) As DalnoMex.NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New DalnoMex.NumricMinMaxValueObject
        Dim AtticMinTempOperate As Double

        Dim filterString As String = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysParVer7_Att_MinAtticTempOperate")
        Dim row As DataRow = (From c In dt_table.Select(filterString)).FirstOrDefault()

        AtticMinTempOperate = TempToView(0.5, False) - TempToView(0, False)

        If row Is Nothing Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MinAtticTempOperate field in the data table.")
        End If

        objNumricMinMaxValue.MinValue = row(1)
        objNumricMinMaxValue.MaxValue = TempToView(70, False)
        Return objNumricMinMaxValue

    End Function

    ''' <summary>
    ''' Standard-mode counterpart: the lower bound is the SysPar minimum row's value. This is the
    ''' only bound built with True as TempToView's second argument.
    ''' </summary>
    Private Function GetAtticMaxTempDisAtticBoundaries(ByVal dt_table As DataTable) As DalnoMex.NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New DalnoMex.NumricMinMaxValueObject
        Dim AtticMinTempOperate As Single

        Dim filterString As String = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_Att_MinAtticTempOperate")
        Dim row As DataRow = (From c In dt_table.Select(filterString)).FirstOrDefault()

        AtticMinTempOperate = DiffToView(0.5)

        If row Is Nothing Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MaxTempDisAttic field in the data table.")
        End If

        objNumricMinMaxValue.MinValue = row(1)
        objNumricMinMaxValue.MaxValue = TempToView(70, True)
        Return objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Grid-table overload. It looks up the row through TheDataTable and throws when the row is
    ''' absent, but it sets only MinValue, leaving MaxValue as a new NumricMinMaxValueObject holds
    ''' it.
    ''' </summary>
    Private Function GetAtticMinTempBoundaries(ByVal dt_table As DalnoMex.datagridTable) As DalnoMex.NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New DalnoMex.NumricMinMaxValueObject

        objNumricMinMaxValue.MinValue = TempToView(-40, False)
        Dim filterString As String = String.Format("{0} LIKE '{1}'", dt_table.ColumnName(0), "SysParVer7_Att_MaxTempDisAttic")
        Dim row As DataRow = (From c In dt_table.TheDataTable.Select(filterString)).FirstOrDefault()
        If row Is Nothing Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MaxTempDisAttic field in the data table.")
        End If

        Return objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Grid-table overload giving the same bounds as the DataTable version: the lower bound is the
    ''' minimum row's value and the upper bound is 70 through TempToView.
    ''' </summary>
    Private Function GetAtticMaxTempBoundaries(ByVal dt_table As DalnoMex.datagridTable) As DalnoMex.NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New DalnoMex.NumricMinMaxValueObject
        Dim filterString As String = String.Format("{0} LIKE '{1}'", dt_table.ColumnName(0), "SysParVer7_Att_MinAtticTempOperate")
        Dim row As DataRow = (From c In dt_table.TheDataTable.Select(filterString)).FirstOrDefault()

        If row Is Nothing Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MinAtticTempOperate field in the data table.")
        End If

        objNumricMinMaxValue.MinValue = row(1)
        objNumricMinMaxValue.MaxValue = TempToView(70, False)

        Return objNumricMinMaxValue
    End Function

    Public Overrides Overloads Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim minValue = New Object
        Dim maxValue = New Object
        minValue = 0
        maxValue = 0

        ' The result carries a copy of the table as it was before the edit; the value is written
        ' into that copy only if it is accepted.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.ValidSuccess
        m_objCheckValidationResult.ErrorMsg = ""

        ' Base validation runs first. If it fails, the cell is reset to the help_array value and
        ' returned without any range check.
        If Not MyBase.CheckDefaultValidation(value) = DalnoMex.CheckValidErrorCodes.ValidSuccess Then
            If Not help_array Is Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
            Return m_objCheckValidationResult
        End If

        ' Same key rule as GetMinMaxValue: the text before the first dot in column 0.
        Select Case m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0).ToString.Split(".")(0)
            Case "SysParVer7_Curts_NumStepsCurtsCalibratio", "SysParVer7_Curts_NumStepsVentCalibration", "SysPar_Curts_NumStepsCurtsCalibration", "SysPar_Curts_NumStepsVentCalibration"
                maxValue = 99
                minValue = 0
            Case "SysParVer7_Curts_StopFansCurtMove", "SysPar_Curts_StopFansCurtMove"
                maxValue = 800
                minValue = 0
            ' Stage days may run from -7 to 999, and levels below from 1 to 30, for both version 7
            ' and older names.
            Case "SysParVer7_Curts_FirstDaySecDayOpen", "SysPar_Curts_FirstDaySecDayOpen", "SysParVer7_Curts_SecDay", "SysParVer7_Curts_ThirdDay", "SysParVer7_Curts_ForthDay"
                maxValue = 999
                minValue = -7
            Case "SysParVer7_Curts_FirstLvlSecDayOpen", "SysPar_Curts_FirstLvlSecDayOpen", "SysParVer7_Curts_SecLevel", "SysParVer7_Curts_ThirdLevel", "SysParVer7_Curts_ForthLevel"
                maxValue = 30
                minValue = 1
            Case "SysParVer7_Att_MinAtticTempOperate"
                ' Attic bounds come from the partner row as it stood before this change, so the
                ' two attic temperatures are checked against each other.
                Dim minMax As DalnoMex.NumricMinMaxValueObject = GetAtticMinTempBoundaries(TableDataBeforeChange)

                maxValue = minMax.MaxValue
                minValue = minMax.MinValue
            Case "SysParVer7_Att_MaxTempDisAttic"
                Dim minMax As DalnoMex.NumricMinMaxValueObject = GetAtticMaxTempBoundaries(TableDataBeforeChange)

                maxValue = minMax.MaxValue
                minValue = minMax.MinValue
            Case "SysPar_Att_MinAtticTempOperate"
                Dim minMax As DalnoMex.NumricMinMaxValueObject = GetAtticMinTempOperateBoundaries(TableDataBeforeChange)

                maxValue = minMax.MaxValue
                minValue = minMax.MinValue
            Case "SysPar_Att_MaxTempDisAttic"
                Dim minMax As DalnoMex.NumricMinMaxValueObject = GetAtticMaxTempDisAtticBoundaries(TableDataBeforeChange)

                maxValue = minMax.MaxValue
                minValue = minMax.MinValue

            Case "SysParVer7_Att_OperateToLevel", "SysPar_Att_OperateToLevel"
                maxValue = 30
                minValue = 0
            Case "SysParVer7_ZoneInlet_MotorDelay"
                maxValue = 10
                minValue = 0

            ' These fields are accepted exactly as typed, with no range check: the value is stored
            ' in help_array and in the copy, and the method returns at once.
            Case "SysParVer7_Curts_VentCalobratePowerUp", "SysParVer7_Att_OperateFromTime", "SysParVer7_AttOperateToTime", "SysParVer7_ZoneInlet_OperationMode", _
                 "SysParVer7_ZoneInlet_Compensation", "SysParVer7_ZoneInlet_CompensationDelay", "SysParVer7_ZoneInlet_MaxCompnsationOpening", "SysParVer7_ZoneInlet_Hysteresis", _
                 "SysParVer7_ZoneInlet_AbsMinPosition", "SysPar_Curts_VentCalobratePowerUp", "SysPar_Att_OperateFromTime", "SysPar_AttOperateToTime", "SysPar_ZoneInlet_OperationMode", _
                 "SysPar_ZoneInlet_Operation", "SysPar_ZoneInlet_Compensation", "SysPar_ZoneInlet_CompensationDelay", "SysPar_ZoneInlet_MaxCompnsationOpening", "SysPar_ZoneInlet_Hysteresis", _
                "SysPar_ZoneInlet_Temperature", "SysPar_ZoneInlet_Delay", "SysPar_ZoneInlet_Max", "SysPar_ZoneInlet_AbsMinPosition"

                If Not help_array Is Nothing Then
                    help_array(row_num, col_num) = value
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                Return m_objCheckValidationResult
            ' Names not listed keep both bounds at 0, so CheckMinMaxValue receives the range 0 to
            ' 0 for them.
            Case Else
                'No fields in the system parameters are related to the others
        End Select

        ' If the value is accepted, it goes into both help_array and the copy. If it is rejected,
        ' the error code and message key are set and the cell goes back to its help_array value.
        If DalnoMex.Utilities.CheckMinMaxValue(value, minValue, maxValue) Then
            If Not help_array Is Nothing Then
                help_array(row_num, col_num) = value
            End If
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Else
            m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.MinMaxValue
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            If Not help_array Is Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
        End If

        Return m_objCheckValidationResult
    End Function

End Class
