' Moves one curtain and ventilation settings record between a controller buffer and an editable
' grid. InitializeTable picks a record layout for the table version and sizes the record. CopyData
' then converts each field in a fixed, version-specific order through the shared conversion
' buffer. On display, the vent mode picks a precision or a standard grid layout. Edits come back
' through CheckValidation, which range-checks each cell against a fixed or a cross-field limit,
' and then through UpdateStruct or UpdateStructFromDataTable, which read the grid by field name
' into m_structSysCurtain and m_structZoneInletSet.
Imports DalnoMex.Utilities
Imports DalnoMex
Imports DevicesGroupsManager

''' <summary>
''' Builds on base-class state used throughout: conv_buf, Table_Version, m_enumVentMode,
''' m_enumPlatinumType, m_intMemoryVersion, help_array and the TempToView/TempToTransmit and
''' DiffToView/DiffToTransmit unit converters.
''' </summary>
Public Class Sys_VentAndCurtainLevels
    Inherits cPlatinumProTable

#Region "Structures"

    ''' <summary>
    ''' Zone-inlet settings that share the record with the curtain structure; the fields are
    ''' declared in the same order in which CopyZoneInletDataVer6 converts them.
    ''' </summary>
    Structure StructZoneInletSet
        ''' <summary>
        ''' Stored in transmit units; the grid shows it through DiffToView, and
        ''' UpdateTunnelCurtainsStruct writes it back through DiffToTransmit.
        ''' </summary>
        Public Hysteresis As Single
        Public IsByPosition As Byte
        Public Compensation As Byte
        Public CompensationDelay As Byte
        Public MaxCompnsationOpening As Byte
        Public NumStepsToCalib As Byte
        ''' <summary>
        ''' Transferred only by CopyZoneInletDataVer6, so for table versions below 6 it is never
        ''' filled from or sent to the controller.
        ''' </summary>
        Public AbsMinPosition As Byte
    End Structure
#End Region

#Region "Members"
    ''' <summary>
    ''' Filled from the controller by CopyZoneInletData or CopyZoneInletDataVer6, and from the grid
    ''' only by UpdateTunnelCurtainsStruct on PlatinumV4 and PlatinumE.
    ''' </summary>
    Public m_structZoneInletSet As StructZoneInletSet

    ''' <summary>
    ''' Declared without a type, so it is an Object and every member access on it is late-bound.
    ''' Until InitializeTable assigns a versioned structure it is Nothing, and any property below
    ''' then fails at run time. A field missing from the assigned version's structure also fails
    ''' only at run time.
    ''' </summary>
    Protected m_structSysCurtain

    ''' <summary>
    ''' Maps a combo selection index to a device ID. Index 0 is the "none" ID, the tunnel fans
    ''' follow, and the exhaust fans come after them, so UpdateStructFromDataTable can turn the
    ''' selected position straight into the ID it stores.
    ''' </summary>
    Private m_listFans As New List(Of Integer)

    Protected m_strCurtainsTunnelStepDisplayString As String
#End Region

#Region "Properties"
    ''' <summary>
    ''' Like the properties below, this is a pass-through to the late-bound versioned structure; the
    ''' getter's CByte narrows whatever numeric type that version declares.
    ''' </summary>
    Public Property StepSize As Byte
        Get
            Return CByte(m_structSysCurtain.Step_Size)
        End Get
        Set(value As Byte)
            m_structSysCurtain.Step_Size = value
        End Set
    End Property

    Public Property CurtainStep As Byte
        Get
            Return m_structSysCurtain.Curtain_Step
        End Get
        Set(value As Byte)
            m_structSysCurtain.Curtain_Step = value
        End Set
    End Property

    Public Property StageDelay As Byte
        Get
            Return m_structSysCurtain.Stage_Delay
        End Get
        Set(value As Byte)
            m_structSysCurtain.Stage_Delay = value
        End Set
    End Property

    Public Property CurtRelayLock As Byte
        Get
            Return m_structSysCurtain.Curt_Relay_Lock
        End Get
        Set(value As Byte)
            m_structSysCurtain.Curt_Relay_Lock = value
        End Set
    End Property

    Public Property AtticToLevel As Byte
        Get
            Return m_structSysCurtain.Attic_To_Level
        End Get
        Set(value As Byte)
            m_structSysCurtain.Attic_To_Level = value
        End Set
    End Property
    Public Property Inlet2Level As Byte
        Get
            Return CByte(m_structSysCurtain.Inlet2_Level)
        End Get
        Set(value As Byte)
            m_structSysCurtain.Inlet2_Level = value
        End Set
    End Property

    Public Property Inlet2Calib As Byte
        Get
            Return m_structSysCurtain.Inlet2_Calib
        End Get
        Set(value As Byte)
            m_structSysCurtain.Inlet2_Calib = value
        End Set
    End Property

    Public Property AtticStopFan As Byte
        Get
            Return m_structSysCurtain.Attic_Stop_Fan
        End Get
        Set(value As Byte)
            m_structSysCurtain.Attic_Stop_Fan = value
        End Set
    End Property

    Public Property PowerUpCalib As Byte
        Get
            Return m_structSysCurtain.Power_Up_Calib
        End Get
        Set(value As Byte)
            m_structSysCurtain.Power_Up_Calib = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the byte properties, this and the next four use Short, which is what the grid-reading
    ''' code converts them to with CShort.
    ''' </summary>
    Public Property Inlet2Day As Short
        Get
            Return m_structSysCurtain.Inlet2_Day
        End Get
        Set(value As Short)
            m_structSysCurtain.Inlet2_Day = value
        End Set
    End Property

    Public Property TRCurtStopFan As Short
        Get
            Return m_structSysCurtain.TR_Curt_Stop_Fan
        End Get
        Set(value As Short)
            m_structSysCurtain.TR_Curt_Stop_Fan = value
        End Set
    End Property

    Public Property CurtStopFan As Short
        Get
            Return m_structSysCurtain.Curt_Stop_Fan
        End Get
        Set(value As Short)
            m_structSysCurtain.Curt_Stop_Fan = value
        End Set
    End Property

    Public Property AtticFromTime As Short
        Get
            Return m_structSysCurtain.Attic_From_Time
        End Get
        Set(value As Short)
            m_structSysCurtain.Attic_From_Time = value
        End Set
    End Property

    Public Property AtticToTime As Short
        Get
            Return m_structSysCurtain.Attic_To_Time
        End Get
        Set(value As Short)
            m_structSysCurtain.Attic_To_Time = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the transmitted form of the temperature: the grid readers apply TempToTransmit before
    ''' storing it here, and the display code applies TempToView when showing it.
    ''' </summary>
    Public Property AtticMinTemp As Single
        Get
            Return m_structSysCurtain.Attic_Min_Temp
        End Get
        Set(value As Single)
            m_structSysCurtain.Attic_Min_Temp = value
        End Set
    End Property

    Public Property AtticMaxTemp As Single
        Get
            Return m_structSysCurtain.Attic_Max_Temp
        End Get
        Set(value As Single)
            m_structSysCurtain.Attic_Max_Temp = value
        End Set
    End Property

    ''' <summary>
    ''' Transferred only by CopyDataVer1 (table versions 1 and 65); the later layouts use
    ''' Attic_Max_Temp instead.
    ''' </summary>
    Public Property MaxTempForAttic As Single
        Get
            Return m_structSysCurtain.Max_Temp_For_Attic
        End Get
        Set(value As Single)
            m_structSysCurtain.Max_Temp_For_Attic = value
        End Set
    End Property

    ''' <summary>
    ''' Holds a device ID, which UpdateStructFromDataTable takes from m_listFans rather than from
    ''' the grid's raw selection index.
    ''' </summary>
    Public Property AtticStopFanNew As Integer
        Get
            Return CInt(m_structSysCurtain.Attic_Stop_Fan_New)
        End Get
        Set(value As Integer)
            m_structSysCurtain.Attic_Stop_Fan_New = value
        End Set
    End Property


    ''' <summary>
    ''' Converted only by CopyDataVer5 and CopyDataVer6, and read from the grid only when the memory
    ''' version is at least v18.
    ''' </summary>
    Public Property Temp_Choice As Byte
        Get
            Return m_structSysCurtain.Temp_Choice
        End Get
        Set(value As Byte)
            m_structSysCurtain.Temp_Choice = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes AbsMinPosition on the versioned curtain structure, not the
    ''' m_structZoneInletSet.AbsMinPosition that CopyZoneInletDataVer6 and
    ''' UpdateTunnelCurtainsStruct use.
    ''' </summary>
    Public Property AbsMinPosition As Byte
        Get
            Return m_structSysCurtain.AbsMinPosition
        End Get
        Set(value As Byte)
            m_structSysCurtain.AbsMinPosition = value
        End Set
    End Property

#End Region

#Region "Function"

    ''' <summary>
    ''' Sets only the identity and sizing flags; the record layout and size wait for
    ''' InitializeTable, which needs Table_Version.
    ''' </summary>
    Sub New()
        MyBase.New()
        m_intTableCommandID = &H6E
        _ShowColumnsHeader = False

        ' The table size is obtained from the controller, while InitializeTable also computes
        ' m_intRecordSize locally from the chosen layout.
        Me.m_boolReadTableSizeFromController = True

        Me.m_strTableName = ""

    End Sub

    ''' <summary>
    ''' Must run before CopyData, the grid conversions or any property access, because it creates
    ''' the versioned structure they all touch and builds the fan lookup list.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Clearing first keeps a repeated initialization from appending the fans a second time,
        ' which would shift every combo index after the first run.
        m_listFans.Clear()
        m_listFans.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID)

        ' A copy of the returned tunnel-fan IDs is taken and appended one by one after the "none"
        ' entry; the exhaust fans follow, so their combo positions start after the last tunnel
        ' fan.
        Dim listFansTemp = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Output, True))
        For i As Integer = 0 To listFansTemp.Count - 1
            m_listFans.Add(listFansTemp.Item(i))
        Next

        ' For example, one "none" entry, two tunnel fans and one exhaust fan give four entries,
        ' and grid selection 3 maps to the exhaust fan's ID.
        listFansTemp = New List(Of Integer)((m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Output, True)))
        For i As Integer = 0 To listFansTemp.Count - 1
            m_listFans.Add(listFansTemp.Item(i))
        Next



        ' Versions 1 and 65 share the first layout; any version not listed leaves
        ' m_structSysCurtain unassigned.
        Select Case MyBase.Table_Version
            Case 1, 65
                m_structSysCurtain = New Sys_CurtainsSetup_ver1
            Case 2
                m_structSysCurtain = New Sys_CurtainsSetup_ver2
            Case 3
                m_structSysCurtain = New Sys_CurtainsSetup_ver3
            Case 4
                m_structSysCurtain = New Sys_CurtainsSetup_ver4
            Case 5
                m_structSysCurtain = New Sys_CurtainsSetup_ver5
            Case 6
                ' Version 6 reuses the version-5 curtain layout; it differs only in sending
                ' AbsMinPosition in the zone-inlet part.
                m_structSysCurtain = New Sys_CurtainsSetup_ver5
        End Select
        ' The record size is the curtain structure's size plus the zone-inlet part, and both
        ' depend on the version chosen above.
        m_intRecordSize = Utilities.sizeof(m_structSysCurtain)
        Select Case MyBase.Table_Version
            Case 1 To 5, 65
                ' For versions 1 to 5 and 65, CopyZoneInletData converts every zone-inlet field
                ' except the one-byte AbsMinPosition, so one byte is removed from the structure's
                ' size.
                m_intRecordSize += Utilities.sizeof(m_structZoneInletSet) - 1
            Case Else
                m_intRecordSize += Utilities.sizeof(m_structZoneInletSet)
        End Select

        ' The whole table is one record, so its total data size equals the record size.
        MyBase.m_intTotalTableDataSize = CInt(MyBase.m_intRecordSize)

        Me.m_strCurtainsTunnelStepDisplayString = "Sys_CurtainsSetup_Struct.Curtain_Step"
    End Sub

    ''' <summary>
    ''' Five columns exist in the grid, but only the first two are shown.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    ''' <summary>
    ''' The direction is saved in m_enumDataDirection before dispatching, because the zone-inlet
    ''' helpers read the direction from that field rather than from a parameter.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        m_enumDataDirection = data_direction

        ' Versions outside these cases copy nothing.
        Select Case Table_Version
            Case 1, 65
                Me.CopyDataVer1(data_direction)
            Case 2
                Me.CopyDataVer2(data_direction)
            Case 3
                Me.CopyDataVer3(data_direction)
            Case 4
                Me.CopyDataVer4(data_direction)
            Case 5
                Me.CopyDataVer5(data_direction)
            Case 6
                Me.CopyDataVer6(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' The field order here is the byte layout of the version-1 record: all conversions share
    ''' conv_buf and one running index, so reordering, adding or removing a line shifts every field
    ''' after it.
    ''' </summary>
    Protected Sub CopyDataVer1(data_direction As DataDirection)
        Dim index = 1

        ' index starts at 1 and is passed by reference, so the curtain fields after this call
        ' continue from wherever the zone-inlet block leaves it.
        CopyZoneInletData(index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Step_Size, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curtain_Step, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Stage_Delay, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Relay_Lock, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Level, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Level, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Calib, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Stop_Fan, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Power_Up_Calib, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Day, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.TR_Curt_Stop_Fan, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Stop_Fan, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_From_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Time, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Min_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Max_Temp_For_Attic, data_direction, index)


    End Sub

    ''' <summary>
    ''' Same fields as version 1 except Max_Temp_For_Attic and Attic_Stop_Fan, with Attic_Max_Temp
    ''' and Attic_Stop_Fan_New added, and a different order: the temperatures come first and the
    ''' step and calibration bytes last.
    ''' </summary>
    Protected Sub CopyDataVer2(data_direction As DataDirection)

        Dim index = 1
        CopyZoneInletData(index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Min_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Max_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Stop_Fan_New, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Day, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.TR_Curt_Stop_Fan, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Stop_Fan, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_From_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Step_Size, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curtain_Step, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Stage_Delay, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Relay_Lock, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Level, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Level, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Calib, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Power_Up_Calib, data_direction, index)

    End Sub
    ''' <summary>
    ''' Drops Curtain_Step, Inlet2_Calib and Power_Up_Calib from the version-2 order; PrepareMDT
    ''' removes their grid rows for the same versions.
    ''' </summary>
    Protected Sub CopyDataVer3(data_direction As DataDirection)

        Dim index = 1
        CopyZoneInletData(index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Min_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Max_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Stop_Fan_New, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Day, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.TR_Curt_Stop_Fan, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Stop_Fan, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_From_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Step_Size, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Stage_Delay, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Relay_Lock, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Level, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Level, data_direction, index)

    End Sub
    ''' <summary>
    ''' Same as version 3 without TR_Curt_Stop_Fan, which matches the display code showing that row
    ''' only below version 4.
    ''' </summary>
    Protected Sub CopyDataVer4(data_direction As DataDirection)

        Dim index = 1
        CopyZoneInletData(index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Min_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Max_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Stop_Fan_New, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Day, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Stop_Fan, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_From_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Step_Size, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Stage_Delay, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Relay_Lock, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Level, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Level, data_direction, index)

    End Sub

    ''' <summary>
    ''' Same order as version 4 with Temp_Choice appended last.
    ''' </summary>
    Protected Sub CopyDataVer5(data_direction As DataDirection)

        Dim index = 1
        CopyZoneInletData(index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Min_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Max_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Stop_Fan_New, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Day, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Stop_Fan, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_From_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Step_Size, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Stage_Delay, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Relay_Lock, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Level, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Level, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Temp_Choice, data_direction, index)
    End Sub

    ''' <summary>
    ''' The curtain part matches version 5; only the zone-inlet block differs, because it uses the
    ''' helper that also converts AbsMinPosition.
    ''' </summary>
    Protected Sub CopyDataVer6(data_direction As DataDirection)

        Dim index = 1
        CopyZoneInletDataVer6(index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Min_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Max_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_Stop_Fan_New, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Day, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Stop_Fan, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_From_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Step_Size, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Stage_Delay, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Curt_Relay_Lock, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Attic_To_Level, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Inlet2_Level, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structSysCurtain.Temp_Choice, data_direction, index)
    End Sub


    ''' <summary>
    ''' Converts six zone-inlet fields in declaration order and leaves out AbsMinPosition. It takes
    ''' the direction from m_enumDataDirection, so it must only run after CopyData has set that
    ''' field.
    ''' </summary>
    Private Sub CopyZoneInletData(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.Hysteresis, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.IsByPosition, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.Compensation, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.CompensationDelay, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.MaxCompnsationOpening, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.NumStepsToCalib, m_enumDataDirection, index)

    End Sub

    ''' <summary>
    ''' Identical to CopyZoneInletData plus AbsMinPosition at the end, which is the extra byte
    ''' counted in the version-6 record size.
    ''' </summary>
    Private Sub CopyZoneInletDataVer6(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.Hysteresis, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.IsByPosition, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.Compensation, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.CompensationDelay, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.MaxCompnsationOpening, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.NumStepsToCalib, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structZoneInletSet.AbsMinPosition, m_enumDataDirection, index)
    End Sub

    ''' <summary>
    ''' Precision vent mode gets the positional, version-dependent layout; every other mode gets the
    ''' standard layout with named rows.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As Lang)

        If m_enumVentMode = DalnoMex.VentMode.precision Then
            Me.ConvertDataPrecision(dg_table)
        Else
            Me.ConvertDataStandard(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' The combo, header and decimal row indexes start at 0 and are passed along by reference, but
    ''' only the row count is used after the call.
    ''' </summary>
    Protected Overridable Sub ConvertDataPrecision(ByRef dg_table As DalnoMex.datagridTable)
        Dim rows_count = 0
        Dim combo_row_index As Integer = 0
        Dim header_row_index As Integer = 0

        Dim Decimal_row_index As Integer = 0


        ' After this call, rows_count holds how many rows the precision layout added, for example
        ' 11 for version 1.
        UpdateCurtainSetInGrid(dg_table, rows_count, combo_row_index, header_row_index, Decimal_row_index)

        ' The total row count has to be recorded before UpdateHelpArray, which works on the grid
        ' just filled.
        m_intTableTotalRows = rows_count

        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Same flow as ConvertDataPrecision but with the standard layout, whose rows carry their field
    ''' keys in column 2.
    ''' </summary>
    Protected Overridable Sub ConvertDataStandard(ByRef dg_table As DalnoMex.datagridTable)
        Dim rows_count = 0
        Dim combo_row_index As Integer = 0
        Dim header_row_index As Integer = 0
        Dim Decimal_row_index As Integer = 0

        UpdateCurtainSetInGridStandard(dg_table, rows_count, combo_row_index, header_row_index, Decimal_row_index)

        m_intTableTotalRows = rows_count

        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Each data row gets its value in column 1 and its lookup key in column 2. Column 3 receives
    ''' the result of utilities.increase, the only call that moves row_num on. UpdateStructStandard
    ''' finds most of these rows by the column-2 keys, but it reads the stop fan by fixed position.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGridStandard(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer,
                                                             ByRef combo_row_index As Integer, ByRef header_row_index As Integer,
                                                             ByRef Decimal_row_index As Integer)

        With dg_table
            .AddRow()
            ' A spacer row with an empty value and no key, which still counts toward the row
            ' positions below.
            .Item(utilities.increase(row_num), 1) = ""

            .AddRow()
            .Item(row_num, 1) = m_structSysCurtain.Inlet2_Calib
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Calib"
            .Item(row_num, 3) = utilities.increase(row_num)

            .AddRow()
            ' Shown as a yes/no language key rather than the raw byte; UpdateStructStandard reads
            ' the raw cell back.
            .Item(row_num, 1) = utilities.LANG_KEY_YES_NO(m_structSysCurtain.Power_Up_Calib)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Power_Up_Calib"
            .Item(row_num, 3) = utilities.increase(row_num)

            ' VENTILATION temperature
            .AddRow()
            .Item(utilities.increase(row_num), 1) = ""

            .AddRow()
            ' The versioned structure stores transmit units, so each temperature is converted for
            ' display here and back with TempToTransmit in UpdateStructStandard.
            .Item(row_num, 1) = MyBase.TempToView(CType(m_structSysCurtain.Attic_Min_Temp, Single))
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp_STD"
            .Item(row_num, 3) = utilities.increase(row_num)

            .AddRow()
            .Item(row_num, 1) = MyBase.TempToView(CType(m_structSysCurtain.Attic_Max_Temp, Single))
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMaxTemp_STD"
            .Item(row_num, 3) = utilities.increase(row_num)

            .AddRow()
            ' The stored number is shown as a time string; FromTimeToNum reverses it when the grid
            ' is read back.
            .Item(row_num, 1) = FromNumToTime(m_structSysCurtain.Attic_From_Time)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time_STD"
            .Item(row_num, 3) = utilities.increase(row_num)
            .AddRow()
            .Item(row_num, 1) = FromNumToTime(m_structSysCurtain.Attic_To_Time)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time_STD"
            .Item(row_num, 3) = utilities.increase(row_num)

            .AddRow()
            ' This is the ninth row added here, so with rows_count starting at 0 it is row 8, the
            ' fixed position UpdateStructStandard reads; adding or reordering rows above it breaks
            ' that read.
            .Item(row_num, 1) = m_objDevicesGroupsManager.GroupKeyName(CUInt(m_structSysCurtain.Attic_Stop_Fan_New))
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD"
            .Item(row_num, 3) = utilities.increase(row_num)

        End With
    End Sub

    ''' <summary>
    ''' Builds the language string for the older Attic_Stop_Fan value by turning it into a relay ID
    ''' for GetRelayLanguageString.
    ''' </summary>
    Protected Overridable Function GetAtticStopFanDeviceString() As String

        Dim AtticStopFanDevID As UInt32 = 0
        ' A value of 0 skips the device lookup and gives ID 0, the same "none" entry that
        ' SetAtticStopFanDeviceCombo puts first.
        If m_structSysCurtain.Attic_Stop_Fan > 0 Then
            AtticStopFanDevID = CUInt(m_objDevicesGroupsManager.DeviceNumber(CInt(m_structSysCurtain.Attic_Stop_Fan)))
        End If
        ' For a positive value the ID is the device number plus the value itself; for example, a
        ' device number of 10 for value 2 gives 12.
        AtticStopFanDevID += m_structSysCurtain.Attic_Stop_Fan
        Return GetRelayLanguageString(AtticStopFanDevID)

    End Function

    ''' <summary>
    ''' Fills only column 1, one value per added row, so each value's position depends on every row
    ''' before it. Versions 1 and 65 always add 11 rows. Other versions add 7, plus 1 below version
    ''' 4, plus 5 zone-inlet rows on PlatinumV4 or PlatinumE, plus 1 more from version 6; for
    ''' example, version 6 on PlatinumE gives 13.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer,
                                                     ByRef combo_row_index As Integer, ByRef header_row_index As Integer,
                                                     ByRef Decimal_row_index As Integer)


        ' Versions 1 and 65 show the calibration fields that later versions no longer transfer,
        ' and Max_Temp_For_Attic in place of Attic_Max_Temp.
        Select Case Me.Table_Version
            Case 1, 65
                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = m_structSysCurtain.Curtain_Step

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = m_structSysCurtain.TR_Curt_Stop_Fan

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = m_structSysCurtain.Inlet2_Day

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = m_structSysCurtain.Inlet2_Level

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = m_structSysCurtain.Inlet2_Calib

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = m_structSysCurtain.Power_Up_Calib

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = MyBase.TempToView(CType(m_structSysCurtain.Attic_Min_Temp, Single))

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = m_structSysCurtain.Attic_To_Level

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = FromNumToTime(m_structSysCurtain.Attic_From_Time)

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = FromNumToTime(m_structSysCurtain.Attic_To_Time)

                dg_table.AddRow()
                dg_table.Item(utilities.increase(row_num), 1) = MyBase.TempToView(CType(m_structSysCurtain.Max_Temp_For_Attic, Single))


            Case Else
                Dim dg = dg_table
                ' TR_Curt_Stop_Fan is transferred only by the version-2 and version-3 layouts, so
                ' the row exists only below version 4.
                If (MyBase.Table_Version < 4) Then
                    dg_table.AddRow()
                    dg.Item(utilities.increase(row_num), 1) = m_structSysCurtain.TR_Curt_Stop_Fan
                End If

                dg_table.AddRow()
                dg.Item(utilities.increase(row_num), 1) = m_structSysCurtain.Inlet2_Day

                dg_table.AddRow()
                dg.Item(utilities.increase(row_num), 1) = m_structSysCurtain.Inlet2_Level

                dg_table.AddRow()
                dg.Item(utilities.increase(row_num), 1) = MyBase.TempToView(CType(m_structSysCurtain.Attic_Min_Temp, Single))

                dg_table.AddRow()
                dg.Item(utilities.increase(row_num), 1) = m_structSysCurtain.Attic_To_Level

                dg_table.AddRow()
                dg.Item(utilities.increase(row_num), 1) = FromNumToTime(m_structSysCurtain.Attic_From_Time)

                dg_table.AddRow()
                dg.Item(utilities.increase(row_num), 1) = FromNumToTime(m_structSysCurtain.Attic_To_Time)

                dg_table.AddRow()
                dg.Item(utilities.increase(row_num), 1) = MyBase.TempToView(CType(m_structSysCurtain.Attic_Max_Temp, Single))

                ' Zone-inlet rows appear only on these two platform types, which are also the only
                ' types for which UpdateTunnelCurtainsStruct reads them back.
                If m_enumPlatinumType = DalnoMex.PlatinumType.PlatinumV4 Or
                    m_enumPlatinumType = DalnoMex.PlatinumType.PlatinumE Then

                    dg_table.AddRow()
                    dg.Item(utilities.increase(row_num), 1) = ZoneInletOpMode

                    dg_table.AddRow()
                    dg.Item(utilities.increase(row_num), 1) = m_structZoneInletSet.Compensation

                    dg_table.AddRow()
                    dg.Item(utilities.increase(row_num), 1) = m_structZoneInletSet.CompensationDelay

                    dg_table.AddRow()
                    dg.Item(utilities.increase(row_num), 1) = m_structZoneInletSet.MaxCompnsationOpening


                    dg_table.AddRow()
                    dg.Item(utilities.increase(row_num), 1) = DiffToView(m_structZoneInletSet.Hysteresis)


                    ' AbsMinPosition is transferred only from version 6, so its row is added only
                    ' then.
                    If MyBase.Table_Version >= 6 Then
                        dg_table.AddRow()
                        dg.Item(utilities.increase(row_num), 1) = m_structZoneInletSet.AbsMinPosition
                    End If

                End If

        End Select
    End Sub

    ''' <summary>
    ''' Trims rows that do not apply before the table is shown, and reports any failure as False
    ''' after logging it instead of letting the exception out.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Dim rslt As Boolean
        Try
            ' updates the MDT
            If (MyBase.Table_Version >= 3) Then

                ' From version 3 the record no longer carries Curtain_Step, Inlet2_Calib or
                ' Power_Up_Calib, so the three rows that edit them are removed.
                RemoveRowMDTByFieldName("SysPar_Curts_NumStepsCurtsCalibration")
                RemoveRowMDTByFieldName("SysPar_Curts_NumStepsVentCalibration")

                RemoveRowMDTByFieldName("SysPar_Curts_VentCalobratePowerUp")

            End If
            ' Success is reported even when the version is below 3 and nothing was removed.
            rslt = True
        Catch ex As Exception
            ' The error is written to the log file under this table's name, and the caller sees
            ' only the False result.
            Utilities.WriteErrorToFile("Vent & Curtain Levels", "PrepareMDT", 0, 0, ex.Message)
            rslt = False
        End Try
        Return rslt
    End Function

    ''' <summary>
    ''' Precision mode reads the grid by its field names; other modes read the standard layout with
    ''' its dotted keys.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If m_enumVentMode = DalnoMex.VentMode.precision Then
            UpdateTunnelCurtainsStruct(dg_table)
        Else
            UpdateStructStandard(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' A second grid-reading path alongside UpdateStruct. Unlike UpdateTunnelCurtainsStruct, it
    ''' also stores the stop-fan device and Temp_Choice, and it never touches the zone-inlet
    ''' settings.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case MyBase.Table_Version
            ' Versions 1 and 65 read the calibration and step fields that only those layouts
            ' transfer, and Max_Temp_For_Attic in place of Attic_Max_Temp.
            Case 1, 65

                m_structSysCurtain.Curtain_Step = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_NumStepsCurtsCalibration", 0))
                m_structSysCurtain.TR_Curt_Stop_Fan = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_StopFansCurtMove", 0))
                m_structSysCurtain.Inlet2_Day = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_FirstDaySecDayOpen", 0))
                m_structSysCurtain.Inlet2_Level = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_FirstLvlSecDayOpen", 0))
                m_structSysCurtain.Inlet2_Calib = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_NumStepsVentCalibration", 0))
                m_structSysCurtain.Power_Up_Calib = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_VentCalobratePowerUp", 0))
                m_structSysCurtain.Attic_Min_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MinAtticTempOperate", 0)))
                m_structSysCurtain.Attic_To_Level = CByte(dg_table.GetValueFromGridByName("SysPar_Att_OperateToLevel", 0))
                m_structSysCurtain.Attic_From_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_Att_OperateFromTime", 0)))
                m_structSysCurtain.Attic_To_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_AttOperateToTime", 0)))
                m_structSysCurtain.Max_Temp_For_Attic = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MaxTempDisAttic", 0)))
            Case Else

                ' For later versions only precision mode reads the day, level, stop-fan and
                ' fan-selection fields; other modes update just the attic temperatures, level and
                ' times.
                If m_enumVentMode = DalnoMex.VentMode.precision Then

                    ' The stop-fans value is read only for memory versions below v17; from v17 the
                    ' stored value is kept unchanged.
                    If m_intMemoryVersion < MemoryVersions.v17 Then
                        m_structSysCurtain.TR_Curt_Stop_Fan = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_StopFansCurtMove", 0))
                    End If

                    m_structSysCurtain.Inlet2_Day = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_FirstDaySecDayOpen", 0))
                    m_structSysCurtain.Inlet2_Level = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_FirstLvlSecDayOpen", 0))
                    m_structSysCurtain.Attic_Min_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MinAtticTempOperate", 0)))
                    m_structSysCurtain.Attic_To_Level = CByte(dg_table.GetValueFromGridByName("SysPar_Att_OperateToLevel", 0))
                    m_structSysCurtain.Attic_From_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_Att_OperateFromTime", 0)))
                    m_structSysCurtain.Attic_To_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_AttOperateToTime", 0)))
                    m_structSysCurtain.Attic_Max_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MaxTempDisAttic", 0)))
                    ' The grid holds the combo position, which is mapped through m_listFans to a
                    ' device ID; for example, position 0 stores the "none" device ID. A position
                    ' past the end of the list raises an out-of-range error.
                    m_structSysCurtain.Attic_Stop_Fan_New = CInt(m_listFans(CInt(dg_table.GetValueFromGridByName("SysPar_Att_StopFanNew", 0))))

                    ' Temp_Choice is read only from memory version v18, and only CopyDataVer5 and
                    ' CopyDataVer6 send it.
                    If m_intMemoryVersion >= MemoryVersions.v18 Then
                        m_structSysCurtain.Temp_Choice = CByte(dg_table.GetValueFromGridByName("SysPar_Att_Ventilation_By", 0))
                    End If


                Else
                    ' Standard mode reads the same MDT field names here as precision mode, not the
                    ' dotted keys that UpdateStructStandard uses.
                    m_structSysCurtain.Attic_Min_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MinAtticTempOperate", 0)))
                    m_structSysCurtain.Attic_To_Level = CByte(dg_table.GetValueFromGridByName("SysPar_Att_OperateToLevel", 0))
                    m_structSysCurtain.Attic_From_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_Att_OperateFromTime", 0)))
                    m_structSysCurtain.Attic_To_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_AttOperateToTime", 0)))
                    m_structSysCurtain.Attic_Max_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MaxTempDisAttic", 0)))
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Grid-reading path for precision mode called from UpdateStruct. It is the only reader that
    ''' writes the zone-inlet settings, and it never sets Attic_Stop_Fan_New or Temp_Choice.
    ''' </summary>
    Protected Overridable Sub UpdateTunnelCurtainsStruct(ByVal dg_table As DalnoMex.datagridTable)
        Select Case MyBase.Table_Version
            Case 1, 65

                m_structSysCurtain.Curtain_Step = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_NumStepsCurtsCalibration", 0))
                m_structSysCurtain.TR_Curt_Stop_Fan = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_StopFansCurtMove", 0))
                m_structSysCurtain.Inlet2_Day = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_FirstDaySecDayOpen", 0))
                m_structSysCurtain.Inlet2_Level = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_FirstLvlSecDayOpen", 0))
                m_structSysCurtain.Inlet2_Calib = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_NumStepsVentCalibration", 0))
                m_structSysCurtain.Power_Up_Calib = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_VentCalobratePowerUp", 0))

                m_structSysCurtain.Attic_Min_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MinAtticTempOperate", 0)))
                ' The level is converted with CShort here, while UpdateStructFromDataTable uses
                ' CByte for the same field.
                m_structSysCurtain.Attic_To_Level = CShort(dg_table.GetValueFromGridByName("SysPar_Att_OperateToLevel", 0))
                m_structSysCurtain.Attic_From_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_Att_OperateFromTime", 0)))
                m_structSysCurtain.Attic_To_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_AttOperateToTime", 0)))
                m_structSysCurtain.Max_Temp_For_Attic = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MaxTempDisAttic", 0)))


            Case Else

                ' As in UpdateStructFromDataTable, the stop-fans value is read only below memory
                ' version v17.
                If m_intMemoryVersion < MemoryVersions.v17 Then
                    m_structSysCurtain.TR_Curt_Stop_Fan = CInt(dg_table.GetValueFromGridByName("SysPar_Curts_StopFansCurtMove", 0))
                End If

                m_structSysCurtain.Inlet2_Day = CShort(dg_table.GetValueFromGridByName("SysPar_Curts_FirstDaySecDayOpen", 0))
                m_structSysCurtain.Inlet2_Level = CByte(dg_table.GetValueFromGridByName("SysPar_Curts_FirstLvlSecDayOpen", 0))

                m_structSysCurtain.Attic_Min_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MinAtticTempOperate", 0)))
                m_structSysCurtain.Attic_To_Level = CShort(dg_table.GetValueFromGridByName("SysPar_Att_OperateToLevel", 0))
                m_structSysCurtain.Attic_From_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_Att_OperateFromTime", 0)))
                m_structSysCurtain.Attic_To_Time = FromTimeToNum(CStr(dg_table.GetValueFromGridByName("SysPar_AttOperateToTime", 0)))
                m_structSysCurtain.Attic_Max_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_Att_MaxTempDisAttic", 0)))

                ' These are the same platform types for which UpdateCurtainSetInGrid adds
                ' zone-inlet rows; on other types the zone-inlet structure keeps its controller
                ' values.
                If m_enumPlatinumType = DalnoMex.PlatinumType.PlatinumV4 Or
                   m_enumPlatinumType = DalnoMex.PlatinumType.PlatinumE Then

                    m_structZoneInletSet.Compensation = CByte(dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Compensation", 0))
                    m_structZoneInletSet.CompensationDelay = CByte(dg_table.GetValueFromGridByName("SysPar_ZoneInlet_CompensationDelay", 0))

                    m_structZoneInletSet.Hysteresis = MyBase.DiffToTransmit(CSng(dg_table.GetValueFromGridByName("SysPar_ZoneInlet_Hysteresis", 0)))
                    m_structZoneInletSet.MaxCompnsationOpening = CByte(dg_table.GetValueFromGridByName("SysPar_ZoneInlet_MaxCompnsationOpening", 0))

                    ' The operation mode is taken from the raw column-1 cell of the row found by
                    ' name, not through GetValueFromGridByName, and then narrowed with CByte.
                    m_structZoneInletSet.IsByPosition = CByte(dg_table.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "SysPar_ZoneInlet_OperationMode", 0), 1))

                    ' The row is read only from memory version v24; in older memory versions
                    ' AbsMinPosition keeps its current value.
                    If m_intMemoryVersion >= MemoryVersions.v24 Then
                        m_structZoneInletSet.AbsMinPosition = CByte(dg_table.GetValueFromGridByName("SysPar_ZoneInlet_AbsMinPosition", 0))
                    End If
                End If

        End Select

    End Sub


    ''' <summary>
    ''' Reads back the standard layout built by UpdateCurtainSetInGridStandard, finding rows by
    ''' their dotted keys, except for the stop fan.
    ''' </summary>
    Private Sub UpdateStructStandard(dg_table As DalnoMex.datagridTable)

        m_structSysCurtain.Inlet2_Calib = CByte(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Inlet2_Calib", 0))
        ' The raw cell is assigned straight to the late-bound field, without the CByte conversion
        ' used on the line above.
        m_structSysCurtain.Power_Up_Calib = dg_table.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Power_Up_Calib", 0), 1)

        Me.m_structSysCurtain.Attic_Min_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.AtticMinTemp_STD", 0)))
        Me.m_structSysCurtain.Attic_Max_Temp = MyBase.TempToTransmit(CSng(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.AtticMaxTemp_STD", 0)))

        Me.m_structSysCurtain.Attic_From_Time = FromTimeToNum((CStr(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Attic_From_Time_STD", 0))))
        Me.m_structSysCurtain.Attic_To_Time = FromTimeToNum((CStr(dg_table.GetValueFromGridByName("Sys_CurtainsSetup_Struct.Attic_To_Time_STD", 0))))
        ' Read by fixed position: row 8 is where UpdateCurtainSetInGridStandard places the
        ' stop-fan row, so this read depends on that method's row order.
        m_structSysCurtain.Attic_Stop_Fan_New = dg_table.Item(8, 1)

    End Sub

    ''' <summary>
    ''' Fills the stop-fan combo list: entry 0 is the "none" relay string, followed by one relay
    ''' string per possible tunnel or exhaust fan slot.
    ''' </summary>
    Protected Overridable Sub SetAtticStopFanDeviceCombo(ByVal AtticStopFanRow As Integer, ByRef dg_table As DalnoMex.datagridDisplay)

        'Set the none selection which is the first one in the list of AtticStopFanlist
        dg_table.ComboCellList(AtticStopFanRow, 1) = GetRelayLanguageString(0)


        ' The count is the sum of the two groups' maximum sizes, so the list has that many entries
        ' plus one; for example, maxima of 4 and 6 give relay strings for IDs 1 to 10 after
        ' "none".
        Dim maxDevInGroup As UInt32 = CUInt(CShort(m_objDevicesGroupsManager.MaxDevicesInGroup("ExhaustFan", TypeOfIO.Output) + m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelFan", TypeOfIO.Output)))
        ' A 1UI start keeps the loop unsigned, matching maxDevInGroup; with a sum of 0 the loop
        ' body does not run and only "none" is listed.
        For i = 1UI To maxDevInGroup
            dg_table.ComboCellList(AtticStopFanRow, 1) = GetRelayLanguageString(i)
        Next

    End Sub


    ''' <summary>
    ''' Gives the numeric range for the field in the given row. Unmatched field names keep the 0 and
    ''' 0 limits and the empty message set first. The validation result's copy of the table is
    ''' refreshed as a side effect.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject


        ' These start values are what names outside the Select cases end up with.
        Dim min_value = 0
        Dim max_value = 0
        MyBase.m_objNumricMinMaxValue.MaxValue = max_value
        MyBase.m_objNumricMinMaxValue.MinValue = min_value

        MyBase.m_objNumricMinMaxValue.Message = ""

        ' The table is copied into the validation result first, because the field name below is
        ' read from that copy rather than from dt_table.
        MyBase.m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy
        MyBase.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        MyBase.m_objCheckValidationResult.ErrorMsg = ""

        ' The field name is the part of column 0 before the first dot; for example
        ' "SysPar_ZoneInlet_Hysteresis.x" becomes "SysPar_ZoneInlet_Hysteresis".
        Dim value_name = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0)).Split(New Char() {"."c})(0)

        Select Case value_name
            Case "SysPar_Att_MinAtticTempOperate"

                ' The attic cases replace the shared result object with a new one instead of
                ' filling it, so later calls then set their limits on that new object.
                MyBase.m_objNumricMinMaxValue = GetAtticMinTempBoundaries(dt_table)

            Case "SysPar_Att_MaxTempDisAttic"
                MyBase.m_objNumricMinMaxValue = GetAtticMaxTempBoundaries(dt_table)
            Case "SysPar_Curts_Close_Below_Out_Temp"
                ' Fixed limits are written in Celsius and converted to the user's display unit, so
                ' the range the user sees follows their unit setting.
                MyBase.m_objNumricMinMaxValue.MinValue = MyBase.TempToView(-20.0!)
                MyBase.m_objNumricMinMaxValue.MaxValue = MyBase.TempToView(50.0!)

            Case "SysPar_ZoneInlet_Hysteresis"
                ' The hysteresis is a difference, so it uses DiffToView rather than TempToView;
                ' this matters when the display unit has an offset.
                MyBase.m_objNumricMinMaxValue.MinValue = MyBase.DiffToView(0.2!)
                MyBase.m_objNumricMinMaxValue.MaxValue = MyBase.DiffToView(2.8!)
            Case "SysPar_ZoneInlet_AbsMinPosition"

                MyBase.m_objNumricMinMaxValue.MinValue = 0
                MyBase.m_objNumricMinMaxValue.MaxValue = 100
        End Select

        Return MyBase.m_objNumricMinMaxValue
    End Function


    ''' <summary>
    ''' The lower bound is -40 in display units, and the upper bound is whatever the
    ''' maximum-attic-temperature row currently holds, so the minimum can never be set above the
    ''' current maximum.
    ''' </summary>
    Private Function GetAtticMinTempBoundaries(ByVal dt_table As DataTable) As NumricMinMaxValueObject
        Dim obj_ret = New NumricMinMaxValueObject()
        obj_ret.MinValue = MyBase.TempToView(-40.0!)

        ' LIKE without wildcards matches the whole name, so column 0 must hold exactly that field
        ' name for the row to be found.
        Dim filterExpression = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_Att_MaxTempDisAttic")

        ' Only the first matching row is used if the name appears more than once.
        Dim dataRows = dt_table.Select(filterExpression).FirstOrDefault
        If (dataRows Is Nothing) Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MaxTempDisAttic field in the data table.")
        End If

        ' The limit is taken from column 1 of that row as stored, with no unit conversion; for
        ' example, a maximum showing 30 allows minimum values up to 30.
        obj_ret.MaxValue = dataRows.Item(1)
        Return obj_ret
    End Function

    ''' <summary>
    ''' Mirrors GetAtticMinTempBoundaries: the lower bound is the current minimum attic temperature
    ''' taken from its row, and the upper bound is 70 converted to display units.
    ''' </summary>
    Private Function GetAtticMaxTempBoundaries(ByVal dt_table As DataTable) As NumricMinMaxValueObject
        Dim obj_ret As New NumricMinMaxValueObject
        Dim filterExpression = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_Att_MinAtticTempOperate")


        Dim dataRows = dt_table.Select(filterExpression).FirstOrDefault
        Dim max_value = CDbl(MyBase.TempToView(0.5!))
        Dim min_value = CDbl(MyBase.TempToView(0.0!))

        If (dataRows Is Nothing) Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MinAtticTempOperate field in the data table.")
        End If

        ' The value is passed on as a string, so the caller's range check compares against the
        ' text from that cell.
        obj_ret.MinValue = CStr(dataRows.Item(1))
        obj_ret.MaxValue = MyBase.TempToView(70.0!)

        Return obj_ret
    End Function

    ''' <summary>
    ''' An overload for the grid wrapper, selected only when a datagridTable is passed. It checks
    ''' that the maximum-temperature row exists and throws if not, but it fills in only the -40
    ''' lower bound.
    ''' </summary>
    Private Function GetAtticMinTempBoundaries(ByVal dt_table As datagridTable) As NumricMinMaxValueObject
        Dim obj_ret As New NumricMinMaxValueObject
        obj_ret.MinValue = MyBase.TempToView(-40.0!)

        Dim filterExpression = String.Format("{0} LIKE '{1}'", dt_table.ColumnName(0), "SysPar_Att_MaxTempDisAttic")

        Dim dataRows = dt_table.TheDataTable.Select(filterExpression).FirstOrDefault
        If (dataRows Is Nothing) Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MaxTempDisAttic field in the data table.")
        End If

        Return obj_ret
    End Function

    ''' <summary>
    ''' An overload for the grid wrapper, with the same lookup and limits as the DataTable version,
    ''' searching the wrapped table directly.
    ''' </summary>
    Private Function GetAtticMaxTempBoundaries(ByVal dt_table As datagridTable) As NumricMinMaxValueObject
        Dim obj_ret As New NumricMinMaxValueObject

        Dim filterExpression = String.Format("{0} LIKE '{1}'", dt_table.ColumnName(0), "SysPar_Att_MinAtticTempOperate")

        Dim dataRows = dt_table.TheDataTable.Select(filterExpression).FirstOrDefault
        If (dataRows Is Nothing) Then
            Throw New Exception("Can not find PLATINUM_PRO_MDT.SysPar_Att_MinAtticTempOperate field in the data table.")
        End If

        obj_ret.MinValue = CStr(dataRows.Item(1))
        obj_ret.MaxValue = MyBase.TempToView(70.0!)

        Return obj_ret
    End Function

    ''' <summary>
    ''' Checks the validation changes entered by GUI
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <param name="row_num">The row_num.</param>
    ''' <param name="col_num">The row col_num.</param>
    ''' <param name="TableDataBeforeChange">data table before the value was changed </param>
    ''' <returns>CheckValidationResulte</returns>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        ' The limits are Objects because the attic cases supply them from another cell's value, or
        ' as a string, rather than as fixed numbers.
        Dim max_value As Object = 0
        Dim min_value As Object = 0

        ' All edits are made on a copy of the table before the change, and that copy is returned
        ' to the caller as the proposed result.
        MyBase.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        MyBase.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        MyBase.m_objCheckValidationResult.ErrorMsg = ""

        ' When the base check rejects the value, the cell in the copy is put back to the value
        ' kept in help_array and the method returns before any range check.
        If (MyBase.CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError) Then
            MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = DirectCast(help_array, Object(,))(row_num, col_num)
            Return m_objCheckValidationResult
        End If


        ' The field name is taken before the first dot, as in GetMinMaxValue.
        Dim value_name = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0)).Split(New Char() {"."c})(0)
        Select Case value_name

            ' Fixed ranges are inclusive; for example the two calibration-step fields accept 0 to
            ' 99.
            Case "SysPar_Curts_NumStepsCurtsCalibration", "SysPar_Curts_NumStepsVentCalibration"
                max_value = 99
                min_value = 0
            Case "SysPar_Curts_StopFansCurtMove"
                max_value = 800
                min_value = 0
            Case "SysPar_Curts_FirstDaySecDayOpen"
                ' The first-day field allows negatives down to -2 as well as days up to 999.
                max_value = 999
                min_value = -2
            Case "SysPar_Curts_FirstLvlSecDayOpen"
                max_value = 30
                min_value = 1
            Case "SysPar_Att_MinAtticTempOperate"
                ' The limits come from the table as it was before this edit, so each attic bound
                ' follows the other field's value before the change.
                Dim dropAtticMinTemp = GetAtticMinTempBoundaries(TableDataBeforeChange)
                max_value = dropAtticMinTemp.MaxValue
                min_value = dropAtticMinTemp.MinValue
            Case "SysPar_Att_MaxTempDisAttic"
                Dim dropAtticMaxTemp = GetAtticMaxTempBoundaries(TableDataBeforeChange)
                max_value = dropAtticMaxTemp.MaxValue
                min_value = dropAtticMaxTemp.MinValue
            Case "SysPar_Att_OperateToLevel"
                max_value = 30
                min_value = 0
            ' These fields are accepted without a range check: the value goes into help_array,
            ' when it exists, and into the copy, and the method returns at once.
            Case "SysPar_Curts_VentCalobratePowerUp", "SysPar_Att_OperateFromTime", "SysPar_AttOperateToTime", "SysPar_ZoneInlet_OperationMode",
                 "SysPar_ZoneInlet_Operation", "SysPar_ZoneInlet_Compensation", "SysPar_ZoneInlet_CompensationDelay",
                 "SysPar_ZoneInlet_MaxCompnsationOpening", "SysPar_ZoneInlet_Hysteresis", "SysPar_ZoneInlet_Temperature",
                 "SysPar_ZoneInlet_Delay", "SysPar_ZoneInlet_Max", "SysPar_ZoneInlet_AbsMinPosition"


                ' help_array is updated as well, so a later rejected edit restores to this newly
                ' accepted value.
                If ((help_array IsNot Nothing)) Then
                    DirectCast(help_array, Object(,))(row_num, col_num) = value
                End If


                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

                Return m_objCheckValidationResult

        End Select


        ' Names not handled above still reach this check with the 0 and 0 limits set at the start.
        If CheckMinMaxValue(value, min_value, max_value) Then

            If ((help_array IsNot Nothing)) Then
                DirectCast(help_array, Object(,))(row_num, col_num) = value
            End If

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

        Else
            ' On a failed check the caller gets the error code and a language key, and the cell is
            ' restored only when help_array exists; otherwise the copy keeps the rejected value.
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.ValueNotValidErrCode
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"

            If ((help_array IsNot Nothing)) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = DirectCast(help_array, Object(,))(row_num, col_num)
            End If
        End If

        Return m_objCheckValidationResult
    End Function
#End Region

End Class
