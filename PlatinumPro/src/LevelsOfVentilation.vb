' Holds a 30-level ventilation table for exhaust and tunnel fans, where each level has a
' temperature difference, on and off seconds, and a cycle state per fan. It converts the table
' between the controller buffer, an editable data grid and per-level records. CopyDataForReceive
' fills m_objListAllLevelsData and snapshots it into m_objListAllLevelsDataClone.
' ConvertDataFromStructureToDataTable restores the working list from that snapshot and fills the
' grid, computing each level's air capacity. Edits pass through CheckValidation, ChangeImages and
' UpdateStruct back into the working list, which CopyDataForTransmit serializes; a successful
' TransmitData refreshes the snapshot. SetRowsAndColsNum sets the column positions that every grid
' method relies on, so it must run before them.
Imports DalnoMex
Imports SolnoLio
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

<Serializable()> _
Public Class LevelsOfVentilation : Inherits VentilationTable

#Region " Const "
    ''' <summary>
    ''' Upper bound for the on-seconds column in GetMinMaxValue and CheckValidation; the off column
    ''' uses OFF_MAX_VAL instead, with the minimum 0 for both.
    ''' </summary>
    Private Const ON_MAX_VAL As Short = 999
    Private Const OFF_MAX_VAL As Short = 9999
    ''' <summary>
    ''' Passed as the chill divisor to UpdateChillrange: MIN_CHILL produces LevelChillRangeMin and
    ''' MAX_CHILL produces LevelChillRangeMax.
    ''' </summary>
    Protected Const MIN_CHILL As Integer = 28
    Private Const MAX_CHILL As Integer = 49
    ''' <summary>
    ''' Not constant because SetRowsAndColsNum moves the diff column and CFM_COLUMN depending on
    ''' weight mode and cycle time.
    ''' </summary>
    Private DIFF_COLUMN As Byte = 3
    Private Const ON_COLUMN As Byte = 1
    Private Const OFF_COLUMN As Byte = 2
    Private CFM_COLUMN As Byte = 3
    ''' <summary>
    ''' EXHAUST and TUNNEL are indexes into DEVICE_COLUMN_COLOR; DeviceIS returns one of them, or
    ''' DEVICe_NOT_EXIST for a column that holds no fan.
    ''' </summary>
    Private Const EXHAUST As Short = 0
    Private Const TUNNEL As Short = 1
    Private Const DEVICe_NOT_EXIST As Short = -1
    ''' <summary>
    ''' Column count before the fan columns are added; SetRowsAndColsNum subtracts one or two from
    ''' it for the on and off columns it hides.
    ''' </summary>
    Protected Const NON_DEVICES_COLUMNS As Integer = 6
    Private EXHAUST_COLOR As Color = Color.LightSeaGreen
    Private TUNNEL_COLOR As Color = Color.LightSalmon
    ''' <summary>
    ''' Element order has to match EXHAUST = 0 and TUNNEL = 1, because PaintDevicesColumns indexes
    ''' this array with DeviceIS results.
    ''' </summary>
    Private DEVICE_COLUMN_COLOR As Color() = {EXHAUST_COLOR, TUNNEL_COLOR}
#End Region

#Region " Enums "
    ''' <summary>
    ''' ChangeImages steps through these values in order and wraps from Rotate back to None. The
    ''' byte value also indexes FanModeImages. For capacity, None counts as zero, Continues as full,
    ''' Cycle and Rotate as scaled by on time, and Rotate fans are also averaged.
    ''' </summary>
    Public Enum FanCycleState As Byte
        None = 0
        Continues = 1
        Cycle = 2
        Rotate = 3
    End Enum
#End Region

#Region " Structures "
    <Serializable()> _
    Protected Class structLevelData : Implements IDisposable
        Public ControllerData As structControllerLevelData
        Public Property LevelOnSeconds As Short
            Get
                Return ControllerData.mLevelOnSeconds
            End Get
            Set(value As Short)
                ControllerData.mLevelOnSeconds = value
            End Set
        End Property
        Public Property LevelOffSeconds As Short
            Get
                Return ControllerData.mLevelOffSeconds
            End Get
            Set(value As Short)
                ControllerData.mLevelOffSeconds = value
            End Set
        End Property
        Public Property LevelDiffTemperature As Single
            Get
                Return ControllerData.mLevelDiffTemperature
            End Get
            Set(value As Single)
                ControllerData.mLevelDiffTemperature = value
            End Set
        End Property
        Public LevelContainsDevicesInRotateMode As Boolean
        Public LevelTotalRotatesCapacity As Single
        Public LevelTotalCapacity As Single
        Public LevelTotalDeviceInRotateMode As Integer
        Public LevelChillRangeMin As Single
        Public LevelChillRangeMax As Single
        Public IsTunnelLevel As Boolean
        Public Property DeviceCycleState(DeviceID As Integer) As FanCycleState
            Get
                ' FansCycleStateInfo is a list of structures, so an ID with no entry yields a
                ' default entry whose CycleState is None; unknown devices therefore read as None.
                Return ControllerData.FansCycleStateInfo.FirstOrDefault(Function(x) x.DeviceID = DeviceID).CycleState
            End Get
            Set(value As FanCycleState)
                ' The fan's current VarPercentage is passed back in, so setting the state leaves
                ' the percentage unchanged.
                ControllerData.SetFanCycleState(DeviceID, value, VarPercentage(DeviceID))
            End Set
        End Property
        ''' <summary>
        ''' Default property, so level(DeviceID) returns this percentage; CalculateDeviceAirCapacity
        ''' uses it as fan speed or as the drive percentage. An unknown ID reads as 0.
        ''' </summary>
        Default Public ReadOnly Property VarPercentage(DeviceID As Integer) As Byte
            Get
                Return ControllerData.FansCycleStateInfo.FirstOrDefault(Function(x) x.DeviceID = DeviceID).VarPercentage
            End Get
        End Property
        ''' <summary>
        ''' One fan entry per ID, in the order of the given list; that order becomes the buffer
        ''' order on transmit and the order of the fan columns in the grid.
        ''' </summary>
        Public Sub New(DevicesExist As List(Of Integer))
            ControllerData = New structControllerLevelData(DevicesExist)
        End Sub
        Public LevelNumber As Short
        ''' <summary>
        ''' MemberwiseClone copies ControllerData as a structure value, but that value still refers
        ''' to the same mFansCycleStateInfo array, so fan edits through either object show in both.
        ''' </summary>
        Public Function DeepCopy() As structLevelData
            Return CType(Me.MemberwiseClone, structLevelData)
        End Function

#Region " Dispose Region "
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    DisposeObject(ControllerData)
                End If
            End If
            ' Set whether or not disposing was requested, so any later Dispose call does nothing.
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region

    End Class

    <Serializable()> _
    Public Structure structControllerLevelData
        ''' <summary>
        ''' The stored form of the fan entries. FansCycleStateInfo returns a new list on every call,
        ''' so writers must index this array directly, as UpdateStruct and CheckValidation do.
        ''' </summary>
        Public mFansCycleStateInfo As structFanCycleStateData()
        Public ReadOnly Property FansCycleStateInfo() As List(Of structFanCycleStateData)
            Get
                Return New List(Of structFanCycleStateData)(mFansCycleStateInfo)
            End Get
        End Property
        Public mLevelDiffTemperature As Single
        Public mLevelOnSeconds As Short
        Public mLevelOffSeconds As Short
        ''' <summary>
        ''' Each entry starts with CycleState None and VarPercentage 0.
        ''' </summary>
        Public Sub New(InstalledFansIDs As List(Of Integer))
            Dim structLevelCycleState As New structFanCycleStateData
            Dim liststructLevelCycleState As New List(Of structFanCycleStateData)
            For Each FanID As Integer In InstalledFansIDs
                structLevelCycleState = New structFanCycleStateData(FanID)
                liststructLevelCycleState.Add(structLevelCycleState)
            Next
            mFansCycleStateInfo = liststructLevelCycleState.ToArray
        End Sub
        ''' <summary>
        ''' Finds the entry by device ID, then locates its position by value equality in a copied
        ''' list; only the writes into the array persist. When VarPercentage is omitted it is stored
        ''' as 0, so a version 1 receive clears any percentage.
        ''' </summary>
        Public Sub SetFanCycleState(FanDeviceID As Integer, CycleState As FanCycleState, Optional VarPercentage As Byte = 0)
            Dim findFanData As structFanCycleStateData = mFansCycleStateInfo.FirstOrDefault(Function(x) x.DeviceID = FanDeviceID)
            Dim index As Short = FansCycleStateInfo.IndexOf(findFanData)
            findFanData.CycleState = CycleState
            ' Indexes the array by position because entries are structures; changing a copy would
            ' not reach the stored data.
            Me.mFansCycleStateInfo(index).CycleState = CycleState
            Me.mFansCycleStateInfo(index).VarPercentage = VarPercentage
        End Sub
    End Structure

    <Serializable()> _
    Public Structure structFanCycleStateData
        Public DeviceID As Integer
        Public CycleState As FanCycleState
        Public VarPercentage As Byte
        Public Sub New(_DeviceID As Integer)
            DeviceID = _DeviceID
            CycleState = FanCycleState.None
        End Sub
    End Structure
#End Region

#Region " Variables "
    ''' <summary>
    ''' Column boundaries recomputed by SetRowsAndColsNum: the last column before the fans, the last
    ''' exhaust fan column, and the last fan column.
    ''' </summary>
    Private _seperator1 As Integer
    Private _seperator2 As Integer
    Private _seperator3 As Integer
    ''' <summary>
    ''' First fan column. SetRowsAndColsNum resets it to 4, 5 or 6 depending on layout.
    ''' </summary>
    Protected START_EXH_COL As Byte = 4
    ''' <summary>
    ''' Both are placed just after the fan columns by SetRowsAndColsNum; ChangeImages uses them to
    ''' tell the grid which cells to refresh.
    ''' </summary>
    Protected AIR_CAPACITY_COLUMN As Byte = 5

    Protected WIND_CHILL_COLUMN As Byte = 6
    ''' <summary>
    ''' Indexed by the FanCycleState byte through PutImages.
    ''' </summary>
    Protected FanModeImages As ImageList = New ImageList
    ''' <summary>
    ''' The working copy of all 30 levels, changed by validation, clicks and UpdateStruct. The clone
    ''' is the copy last received or sent, and it replaces the working copy whenever the grid is
    ''' refilled.
    ''' </summary>
    Protected m_objListAllLevelsData As List(Of structLevelData) = New List(Of structLevelData)
    Protected m_objListAllLevelsDataClone As List(Of structLevelData) = New List(Of structLevelData)
    ''' <summary>
    ''' Shared "current level". SetLevelDevicesData, CalculateDeviceAirCapacity and
    ''' CalculateAirCapacityByCycleTime read and write this field instead of taking a parameter, so
    ''' callers must assign the level they mean before calling them.
    ''' </summary>
    Protected m_structLevelCompleteInfo As structLevelData
    ''' <summary>
    ''' When 0, each level's on and off seconds define its cycle; when nonzero it is a fixed cycle
    ''' length, and the off column is hidden outside weight mode.
    ''' </summary>
    Protected m_intCycleTime As Integer
    Protected m_sngHouseDimention As Single
    ''' <summary>
    ''' Present only in the version 2 and 66 layouts; the grid shows it in the diff cell of the
    ''' first tunnel level.
    ''' </summary>
    Protected m_tunnelTemp As Single
    ''' <summary>
    ''' Exhaust fan IDs followed by tunnel fan IDs; this order fixes the fan entry order and the fan
    ''' column order.
    ''' </summary>
    Protected m_listIntDevicesID As List(Of Integer) = New List(Of Integer)
    Protected m_objTableGridEventListObject As List(Of TableGridEventsHandlerDefinition)
    Private m_boolIsOffColumnDisplayed As Boolean = True
    ''' <summary>
    ''' Maps a grid column to the device ID in it; keys run from START_EXH_COL upward.
    ''' </summary>
    Private m_listDevicesColumnsNumber As SortedList(Of Short, Integer) = New SortedList(Of Short, Integer)
    ''' <summary>
    ''' Computed as total columns minus fan count, which puts the fan columns at the end of the
    ''' table.
    ''' </summary>
    Private m_devicesStartingColumn As Integer

    Private m_objSysVentilationLevels As Sys_VentilationLevels
    ''' <summary>
    ''' Only these columns get bounds in GetMinMaxValue; any other column gets a 0/0 result.
    ''' </summary>
    Private m_listColumnsToValidate As Short()
    ''' <summary>
    ''' Late-bound references created only when a fan sits on a ButterflyController card;
    ''' CalculateDeviceAirCapacity uses them only for such fans.
    ''' </summary>
    Private m_objJalberaDrive As Object
    Private m_objSpeedFanLevels As Object
#End Region

    Public Sub New()
        ' No source gives the four fan mode images: blank placeholders, one per FanCycleState in enum order.
        For intState As Integer = FanCycleState.None To FanCycleState.Rotate
            FanModeImages.Images.Add(New Bitmap(16, 16))
        Next
        ' The record size is assigned twice in this constructor; the later value, 2, is the one
        ' that remains.
        MyBase._ShowColumnsHeader = True
        MyBase.enable_send_to = True
        MyBase.m_intRecordSize = 16
        ' Provisional value; SetRowsAndColsNum recomputes it once the fan counts are known.
        _seperator1 = START_EXH_COL - 1
        m_intTableCommandID = 153

        MyBase.m_intRecordSize = 2
    End Sub
    ''' <summary>
    ''' An empty string means the table can be shown, which requires at least one connected tunnel
    ''' or exhaust fan output. Otherwise it returns the language key of the message to display.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.Output) Then
            Return String.Empty
        ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.Output) Then
            Return String.Empty
        Else
            Return "PP_Message_Levels_JoinString"
        End If
    End Function
    ''' <summary>
    ''' Rebuilds the device ID list and computes m_intTotalTableDataSize, the expected buffer length
    ''' for the table version. A temporary level is built only to measure its size and is then
    ''' disposed.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objSysVentilationLevels = CType(MyBase.CreateObjectReference("Sys_VentilationLevels", True, True), Sys_VentilationLevels)
        ' The drive and speed-level references are needed only to compute capacity for
        ' ButterflyController fans, so they are created only if such a fan is connected.
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.Output, CARD_KIND.ButterflyController) OrElse m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.Output, CARD_KIND.ButterflyController) Then
            m_objJalberaDrive = MyBase.CreateObjectReference("JalberaDrive", True, True)
            m_objSpeedFanLevels = MyBase.CreateObjectReference("SpeedFanLevels", True, True)
        End If
        ' Both lists are cleared so a repeated initialization does not duplicate IDs or levels.
        m_listIntDevicesID.Clear()
        m_objListAllLevelsData.Clear()
        m_listIntDevicesID.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Output, True))
        m_listIntDevicesID.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Output, True))
        m_structLevelCompleteInfo = New structLevelData(m_listIntDevicesID)
        m_intTotalTableDataSize = Utilities.sizeof(m_intCycleTime)
        m_intTotalTableDataSize += Utilities.sizeof(m_sngHouseDimention)
        Select Case Table_Version
            Case 1
                ' Version 1 carries no percentage byte per fan, so one byte per fan is subtracted
                ' from the level size before multiplying by 30 levels.
                m_intTotalTableDataSize += (Utilities.sizeof(m_structLevelCompleteInfo.ControllerData) - m_structLevelCompleteInfo.ControllerData.mFansCycleStateInfo.Count * 1) * 30
            Case 2, 66
                ' Versions 2 and 66 add the tunnel temperature once and use the full level size,
                ' percentage included, for each of the 30 levels.
                m_intTotalTableDataSize += Utilities.sizeof(m_tunnelTemp)
                m_intTotalTableDataSize += Utilities.sizeof(m_structLevelCompleteInfo.ControllerData) * 30
        End Select
        DisposeObject(m_structLevelCompleteInfo)
    End Sub
    ''' <summary>
    ''' Any other Table_Version does nothing, so the level lists keep their previous contents.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()

        Select Case Table_Version
            Case 1
                CopyDataForReceiveVer1()
            Case 2, 66
                CopyDataForReceiveVer2()
        End Select
    End Sub
    ''' <summary>
    ''' Reads from conv_buf with a cursor that starts at 1: cycle time and house dimension, then for
    ''' each of 30 levels the diff, on seconds, off seconds and one ID/state pair per fan. If
    ''' anything fails, the levels already read stay in the list and the snapshot is not refreshed.
    ''' </summary>
    Protected Sub CopyDataForReceiveVer1()
        Dim i, j, DeviceData As Integer
        Dim FanNewState As FanCycleState
        Dim ind As Integer = 1
        m_objListAllLevelsData.Clear()
        Try
            Utilities.ElementConverterA(conv_buf, m_intCycleTime, DataDirection.DataReceived, ind)
            Utilities.ElementConverterA(conv_buf, m_sngHouseDimention, DataDirection.DataReceived, ind)
            For i = 1 To 30
                m_structLevelCompleteInfo = New structLevelData(m_listIntDevicesID)
                m_structLevelCompleteInfo.LevelNumber = i
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelDiffTemperature, DataDirection.DataReceived, ind)
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelOnSeconds, DataDirection.DataReceived, ind)
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelOffSeconds, DataDirection.DataReceived, ind)
                ' Stored in view units here; UpdateStruct later stores transmit units before a
                ' send.
                m_structLevelCompleteInfo.LevelDiffTemperature = DiffToView(m_structLevelCompleteInfo.LevelDiffTemperature)
                ' Levels are numbered 1 to 30, and a FirstTunnelLevel of 0 means there are no
                ' tunnel levels. For example, with FirstTunnelLevel 20, levels 20 to 30 are tunnel
                ' levels.
                m_structLevelCompleteInfo.IsTunnelLevel = CBool(IIf(i >= m_objProgramSetup.FirstTunnelLevel And m_objProgramSetup.FirstTunnelLevel <> 0, True, False))
                For j = 0 To m_listIntDevicesID.Count - 1
                    Utilities.ElementConverterA(conv_buf, DeviceData, DataDirection.DataReceived, ind)
                    Utilities.ElementConverterA(conv_buf, FanNewState, DataDirection.DataReceived, ind)
                    Dim dd As String = m_objDevicesGroupsManager.GroupKeyName(DeviceData)
                    ' Entries are matched by the device ID read from the buffer, not by position,
                    ' so the buffer may list fans in any order.
                    m_structLevelCompleteInfo.ControllerData.SetFanCycleState(DeviceData, FanNewState)
                Next j
                ' Works on m_structLevelCompleteInfo, which at this point is the level just read.
                SetLevelDevicesData()
                m_objListAllLevelsData.Add(m_structLevelCompleteInfo)
            Next i
            ' Serialized copy, so later grid edits to the working list do not change the snapshot.
            m_objListAllLevelsDataClone = DeepClone(m_objListAllLevelsData)
        Catch ex As Exception
            Utilities.WriteErrorToFile("LevelsOfVentilation", "CopyDataForReceiveVer1", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Same layout as version 1, with the tunnel temperature after the house dimension and a
    ''' percentage byte after each fan's state. The snapshot is cleared first, so after a failure it
    ''' stays empty.
    ''' </summary>
    Protected Sub CopyDataForReceiveVer2()
        Dim i, j, DeviceData As Integer
        Dim FanNewState As FanCycleState
        Dim varssPercentage As Byte
        Dim ind As Integer = 1
        m_objListAllLevelsDataClone.Clear()
        m_objListAllLevelsData.Clear()
        Try
            Utilities.ElementConverterA(conv_buf, m_intCycleTime, DataDirection.DataReceived, ind)
            Utilities.ElementConverterA(conv_buf, m_sngHouseDimention, DataDirection.DataReceived, ind)
            Utilities.ElementConverterA(conv_buf, m_tunnelTemp, DataDirection.DataReceived, ind)
            For i = 1 To 30
                m_structLevelCompleteInfo = New structLevelData(m_listIntDevicesID)
                m_structLevelCompleteInfo.LevelNumber = i
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelDiffTemperature, DataDirection.DataReceived, ind)
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelOnSeconds, DataDirection.DataReceived, ind)
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelOffSeconds, DataDirection.DataReceived, ind)
                m_structLevelCompleteInfo.LevelDiffTemperature = DiffToView(m_structLevelCompleteInfo.LevelDiffTemperature)
                m_structLevelCompleteInfo.IsTunnelLevel = CBool(IIf(i >= m_objProgramSetup.FirstTunnelLevel And m_objProgramSetup.FirstTunnelLevel <> 0, True, False))
                For j = 0 To m_listIntDevicesID.Count - 1
                    Utilities.ElementConverterA(conv_buf, DeviceData, DataDirection.DataReceived, ind)
                    Utilities.ElementConverterA(conv_buf, FanNewState, DataDirection.DataReceived, ind)
                    Utilities.ElementConverterA(conv_buf, varssPercentage, DataDirection.DataReceived, ind)
                    m_structLevelCompleteInfo.ControllerData.SetFanCycleState(DeviceData, FanNewState, varssPercentage)
                Next j
                SetLevelDevicesData()
                m_objListAllLevelsData.Add(m_structLevelCompleteInfo)
            Next i
            m_objListAllLevelsDataClone = DeepClone(m_objListAllLevelsData)
        Catch ex As Exception
            Utilities.WriteErrorToFile("LevelsOfVentilation", "CopyDataForReceiveVer2", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Deep copy by a BinaryFormatter round trip through memory, which is why the level types are
    ''' marked Serializable. Nothing in gives Nothing out.
    ''' </summary>
    Public Function DeepClone(Of T)(ByRef orig As T) As T
        If ReferenceEquals(orig, Nothing) Then
            Return Nothing
        End If
        Dim formatter As New BinaryFormatter()
        Dim stream As New MemoryStream()
        formatter.Serialize(stream, orig)
        stream.Seek(0, SeekOrigin.Begin)
        Return CType(formatter.Deserialize(stream), T)
    End Function
    ''' <summary>
    ''' As on receive, only versions 1, 2 and 66 write anything.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Select Case Table_Version
            Case 1
                CopyDataForTransmitVer1()
            Case 2, 66
                CopyDataForTransmitVer2()
        End Select
    End Sub
    ''' <summary>
    ''' Mirrors the version 1 receive layout. Cycle time and house dimension go through
    ''' ElementConverterB, the level fields through ElementConverterA into conv_buf, and both share
    ''' the cursor ind. Fans are written in array order, each with its ID.
    ''' </summary>
    Protected Sub CopyDataForTransmitVer1()
        Dim ind As Integer = 1
        Dim i, j, FanData As Integer
        Dim FansCycleState As structFanCycleStateData
        Try
            Utilities.ElementConverterB(m_intCycleTime, ind)
            Utilities.ElementConverterB(m_sngHouseDimention, ind)
            For Each level As structLevelData In m_objListAllLevelsData
                ' Written as stored; UpdateStruct puts the value converted by DiffToTransmit here
                ' before a send.
                Utilities.ElementConverterA(conv_buf, level.LevelDiffTemperature, DataDirection.DataTransmit, ind)
                Utilities.ElementConverterA(conv_buf, level.LevelOnSeconds, DataDirection.DataTransmit, ind)
                Utilities.ElementConverterA(conv_buf, level.LevelOffSeconds, DataDirection.DataTransmit, ind)
                For j = 0 To level.ControllerData.FansCycleStateInfo.Count - 1
                    FansCycleState = level.ControllerData.mFansCycleStateInfo(j)
                    Utilities.ElementConverterA(conv_buf, FansCycleState.DeviceID, DataDirection.DataTransmit, ind)
                    Utilities.ElementConverterA(conv_buf, FansCycleState.CycleState, DataDirection.DataTransmit, ind)
                Next
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("LevelOfVentilation", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Version 2 layout: adds the tunnel temperature in the header and a percentage byte per fan,
    ''' matching CopyDataForReceiveVer2.
    ''' </summary>
    Protected Sub CopyDataForTransmitVer2()
        Dim ind As Integer = 1
        Dim i, j, FanData As Integer
        Dim FansCycleState As structFanCycleStateData
        Try
            Utilities.ElementConverterB(m_intCycleTime, ind)
            Utilities.ElementConverterB(m_sngHouseDimention, ind)
            Utilities.ElementConverterB(m_tunnelTemp, ind)
            For Each level As structLevelData In m_objListAllLevelsData
                Utilities.ElementConverterA(conv_buf, level.LevelDiffTemperature, DataDirection.DataTransmit, ind)
                Utilities.ElementConverterA(conv_buf, level.LevelOnSeconds, DataDirection.DataTransmit, ind)
                Utilities.ElementConverterA(conv_buf, level.LevelOffSeconds, DataDirection.DataTransmit, ind)
                For j = 0 To level.ControllerData.FansCycleStateInfo.Count - 1
                    FansCycleState = level.ControllerData.mFansCycleStateInfo(j)
                    Utilities.ElementConverterA(conv_buf, FansCycleState.DeviceID, DataDirection.DataTransmit, ind)
                    Utilities.ElementConverterA(conv_buf, FansCycleState.CycleState, DataDirection.DataTransmit, ind)
                    Utilities.ElementConverterA(conv_buf, FansCycleState.VarPercentage, DataDirection.DataTransmit, ind)
                Next
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("LevelOfVentilation", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the column metadata: one row per fan in place of each template row, then removes the
    ''' on and off rows on the same conditions SetRowsAndColsNum uses to hide those columns, so
    ''' metadata and grid stay aligned.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            Dim _IsAction As Boolean = False
            AddDevicesRowsToMDT(TypeOfIO.Output)
            If ByWeight() Then
                Me.RemoveRowMDTByFieldName("LevelCompleteInfo_LevelOnSeconds")
                Me.RemoveRowMDTByFieldName("LevelCompleteInfo_LevelOffSeconds")
            Else
                If m_intCycleTime > 0 Then
                    Me.RemoveRowMDTByFieldName("LevelCompleteInfo_LevelOffSeconds")
                End If
            End If
            Me.m_listObjMTDPropertiesUpdate.Clear()
            ' Sets the LeftMenuItem column to False only on the diff temperature row.
            Me.m_listObjMTDPropertiesUpdate.Add(New cTable.clsMDTUpdatePropertyCriteria(MDT_COLUMNS.LeftMenuItem, _IsAction, m_dtMDTTable.Columns(MDT_COLUMNS.TextKey).ColumnName & "='LevelCompleteInfo_LevelDiffTemperature'"))
            Me.UpdateMetadataTableProperty()
            ReorganiseMDT(MDT_ScreenTemplate.Default)
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("LevelsOfVentilation", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Example with 3 exhaust fans, 2 tunnel fans and cycle time 0: 11 columns, CFM 3, diff 4, fans
    ''' in 6 to 10, separators 5, 8 and 10, air capacity 11 and wind chill 12. With a fixed cycle
    ''' time the off column goes and everything shifts left by one; weight mode drops both on and
    ''' off.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Dim ExhFanNum As Short = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output)
        Dim TunnelFanNum As Short = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Output)
        m_intTableTotalRows = 30
        m_intTableTotalColumns = NON_DEVICES_COLUMNS + ExhFanNum + TunnelFanNum
        If ByWeight() Then
            m_intTableTotalColumns -= 2
            START_EXH_COL = 4
            CFM_COLUMN = 1
            DIFF_COLUMN = 2
        Else
            If m_intCycleTime > 0 Then
                m_boolIsOffColumnDisplayed = False
                m_intTableTotalColumns -= 1
                START_EXH_COL = 5
                CFM_COLUMN = 2
                DIFF_COLUMN = 3
            Else
                m_boolIsOffColumnDisplayed = True
                START_EXH_COL = 6
                CFM_COLUMN = 3
                DIFF_COLUMN = 4
            End If
        End If
        ' The on and off columns stay listed even in weight mode, where GetMinMaxValue gives diff
        ' bounds to every listed column.
        ReDim m_listColumnsToValidate(2)
        m_listColumnsToValidate(0) = DIFF_COLUMN
        m_listColumnsToValidate(1) = ON_COLUMN
        m_listColumnsToValidate(2) = OFF_COLUMN
        _seperator1 = START_EXH_COL - 1
        _seperator2 = _seperator1 + ExhFanNum
        _seperator3 = START_EXH_COL + ExhFanNum + TunnelFanNum - 1
        AIR_CAPACITY_COLUMN = _seperator3 + 1
        WIND_CHILL_COLUMN = AIR_CAPACITY_COLUMN + 1
        Dim colNumber As Byte = START_EXH_COL
        m_listDevicesColumnsNumber.Clear()
        ' Columns are assigned in device-list order, exhaust fans first. The map is cleared first
        ' because Add throws on a duplicate key.
        For i As Integer = 0 To m_listIntDevicesID.Count - 1
            m_listDevicesColumnsNumber.Add(START_EXH_COL + i, m_listIntDevicesID(i))
        Next
        ' Equals START_EXH_COL in all three layouts, because the fan columns are the last ones.
        m_devicesStartingColumn = m_intTableTotalColumns - (m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output) + m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Output))
    End Sub
    ''' <summary>
    ''' Discards unsent edits by restoring the working list from the snapshot, then fills one grid
    ''' row per level. The shared LevelsCFMdictionary is rebuilt with each level's CFM, keyed by
    ''' level number from 1.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        VentilationTable.LevelsCFMdictionary = New Dictionary(Of Integer, Integer)
        m_objListAllLevelsData = DeepClone(m_objListAllLevelsDataClone)
        Dim i, j, LevelCFM As Integer
        Dim LevelData As structLevelData
        For i = 0 To m_intTableTotalRows - 1
            j = 0
            LevelData = m_objListAllLevelsDataClone(i)
            ' Fixed columns are filled by advancing j, in the order level number, on, off,
            ' capacity, diff and tunnel flag, skipping the ones hidden by the layout.
            dg_table.AddData(i + 1, i, increase(j))
            If Not ByWeight() Then
                dg_table.AddData(LevelData.LevelOnSeconds, i, increase(j))
                If m_boolIsOffColumnDisplayed Then
                    dg_table.AddData(LevelData.LevelOffSeconds, i, increase(j))
                End If
            End If
            dg_table.AddData(LevelData.LevelTotalCapacity, i, increase(j))
            If LevelData.IsTunnelLevel And m_objSysVentilationLevels.EnableWindChill Then
                ' Tunnel levels show the marker "-9999" instead of a diff when wind chill is
                ' enabled.
                dg_table.AddData("-9999", i, increase(j))
            Else
                dg_table.AddData(LevelData.LevelDiffTemperature, i, increase(j))
            End If
            dg_table.AddData(Convert.ToInt16(LevelData.IsTunnelLevel), i, increase(j))
            For k As Integer = 0 To LevelData.ControllerData.FansCycleStateInfo.Count - 1
                Dim FanData As structFanCycleStateData = LevelData.ControllerData.FansCycleStateInfo(k)
                ' Fan states go into fixed columns starting at m_devicesStartingColumn, in the
                ' level's array order.
                dg_table.AddData(CInt(CByte(FanData.CycleState)), i, m_devicesStartingColumn + k)
            Next
            ' CFM is recomputed from the snapshot rather than taken from LevelTotalCapacity, and
            ' it is written into CFM_COLUMN.
            LevelCFM = CalculateLevelCFM(i, m_objListAllLevelsDataClone)
            dg_table.AddData(LevelCFM, i, CInt(CFM_COLUMN))
            VentilationTable.LevelsCFMdictionary.Add(i + 1, LevelCFM)
        Next
        If m_objProgramSetup.FirstTunnelLevel > 0 Then
            ' The tunnel temperature overwrites the diff cell of the first tunnel level's row,
            ' FirstTunnelLevel - 1, including any "-9999" marker placed there.
            dg_table.AddData(TempToView(m_tunnelTemp), m_objProgramSetup.FirstTunnelLevel - 1, DIFF_COLUMN)
        End If
        ' help_array holds the last accepted cell values; the validation routines restore cells
        ' from it when input is rejected.
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Continuous and cycling fans add their full computed capacity, while rotating fans are
    ''' averaged and added once. For example, fans at 1000 and 2000 plus two rotating fans at 3000
    ''' each give 3000 + 6000 / 2 = 6000. A fractional average is rounded when stored back into the
    ''' Integer.
    ''' </summary>
    Private Function CalculateLevelCFM(rownumber As Integer, allLevelsData As List(Of structLevelData)) As Integer
        Dim ExhaustCapacity As Integer = 0
        Dim TunnelCapacity As Integer = 0
        Dim DeviceCapacity As Integer = 0
        Dim DevicesInRotateMode As Integer = 0
        ' Must be set because CalculateDeviceAirCapacity reads the level through this shared
        ' field.
        m_structLevelCompleteInfo = allLevelsData(rownumber)
        For Each Device As structFanCycleStateData In allLevelsData(rownumber).ControllerData.FansCycleStateInfo
            DeviceCapacity = CalculateDeviceAirCapacity(Device.DeviceID)
            If Device.CycleState = FanCycleState.Rotate Then
                TunnelCapacity += DeviceCapacity
                DevicesInRotateMode += 1
            Else
                ExhaustCapacity += DeviceCapacity
            End If
        Next
        If DevicesInRotateMode > 0 Then
            ExhaustCapacity += (TunnelCapacity / DevicesInRotateMode)
        End If
        Return ExhaustCapacity
    End Function
    ''' <summary>
    ''' Copies every grid row back into its level. The level is taken out and reinserted at the same
    ''' index; on an exception the partly updated level is put back, so the list keeps all 30
    ''' entries and stays in row order.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i, j, FanIndex As Integer
        For i = 0 To MyBase.m_intTableTotalRows - 1
            Dim IsLevelRemoved As Boolean = False
            Try
                m_structLevelCompleteInfo = m_objListAllLevelsData.Item(i)
                m_objListAllLevelsData.RemoveAt(i)
                IsLevelRemoved = True
                ' A non-numeric diff cell leaves the stored diff unchanged; a numeric one is
                ' converted to transmit units.
                If IsNumeric(dg_table.Item(i, "LevelCompleteInfo_LevelDiffTemperature")) Then
                    m_structLevelCompleteInfo.LevelDiffTemperature = DiffToTransmit(CSng(dg_table.Item(i, "LevelCompleteInfo_LevelDiffTemperature")))
                End If
                If Not ByWeight() Then
                    ' The on value is converted without a null check, so an empty cell throws and
                    ' the row is handled by the catch.
                    m_structLevelCompleteInfo.LevelOnSeconds = CShort(dg_table.Item(i, "LevelCompleteInfo_LevelOnSeconds"))
                    If m_boolIsOffColumnDisplayed Then
                        If dg_table.Item(i, OFF_COLUMN) IsNot DBNull.Value Then
                            m_structLevelCompleteInfo.LevelOffSeconds = CShort(dg_table.Item(i, "LevelCompleteInfo_LevelOffSeconds"))
                        End If
                    End If
                End If
                For FanIndex = 0 To m_structLevelCompleteInfo.ControllerData.FansCycleStateInfo.Count - 1
                    ' Fan states are read by array position from the fan columns, the same mapping
                    ' ConvertDataFromStructureToDataTable uses to write them.
                    m_structLevelCompleteInfo.ControllerData.mFansCycleStateInfo(FanIndex).CycleState = CByte(dg_table.Item(i, m_devicesStartingColumn + FanIndex))
                Next
                m_objListAllLevelsData.Insert(i, m_structLevelCompleteInfo)
            Catch ex As Exception
                If IsLevelRemoved Then
                    m_objListAllLevelsData.Insert(i, m_structLevelCompleteInfo)
                End If
                WriteErrorToFile("LevelsOfVentilation", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Each metadata row whose FieldName contains "Device" is a template for one device group. It
    ''' is replaced by one row per device in that group, and later templates are shifted right by
    ''' the columns already added. Returns False on the first failure, leaving the metadata partly
    ''' expanded.
    ''' </summary>
    Protected Overrides Function AddDevicesRowsToMDT(deviceIOType As DalnoMex.TypeOfIO) As Boolean
        Dim ColIndex As Integer = 0
        Dim deviceFanDataRows = Me.MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "Device")).OrderBy(Function(row) row("FromCol")).ToList
        For i As Integer = 0 To deviceFanDataRows.Count - 1
            Try
                Dim FromCol As Integer = deviceFanDataRows(i)("FromCol") + If(ColIndex > 0, ColIndex, 0)
                Dim rowIndex As Integer = Me.MetadataTable.Rows.IndexOf(deviceFanDataRows(i))
                Dim deviceField As Object = deviceFanDataRows(i)("FieldName")
                ' The group key is the second underscore-separated part of FieldName with "Device"
                ' removed, so a part such as "DeviceTunnelFan" names the group "TunnelFan".
                Dim deviceNumber As Object = deviceField.Split("_")(1).Replace("Device", "")
                Dim DeviceIDs As List(Of Integer) = Me.m_objDevicesGroupsManager.GroupDevicesIDs(deviceNumber, deviceIOType, True)
                Dim index As Integer = 0
                For Each DeviceID As Integer In DeviceIDs
                    Dim Dev As DeviceID
                    Dev.DeviceID = DeviceID
                    Dim ColumnIndex As Short = increase(FromCol)
                    Dim NewRow As DataRow = Me.MetadataTable.NewRow
                    NewRow.ItemArray = Me.MetadataTable.Rows(rowIndex).ItemArray.Clone

                    Dim DeviceCardType As CARD_KIND = m_objDevicesGroupsManager.GetDeviceCardType(Dev.DeviceID)
                    NewRow("FieldName") = String.Concat(deviceField, "_", Dev.DeviceNumber + 1)
                    If DeviceCardType = CARD_KIND.PlatinumDriveController And (MemoryVersion >= 11) Then
                        ' PlatinumDriveController fans from memory version 11 get a "~" header
                        ' prefix and ButterflyController fans get "^ "; otherwise the header is
                        ' the template text plus the device number. A template header of "0"
                        ' becomes just the number.
                        NewRow("HeaderText") = If(NewRow("HeaderText") = "0", "~" & (Dev.DeviceNumber + 1).ToString, String.Format("~{0}{1}", NewRow("HeaderText"), Dev.DeviceNumber + 1))
                        NewRow("MobileHeaderText") = If(NewRow("MobileHeaderText") = "0", "~" & (Dev.DeviceNumber + 1).ToString, String.Format("~{0}{1}", NewRow("MobileHeaderText"), Dev.DeviceNumber + 1))
                    ElseIf DeviceCardType = CARD_KIND.ButterflyController Then
                        NewRow("HeaderText") = If(NewRow("HeaderText") = "0", "~" & (Dev.DeviceNumber + 1).ToString, String.Format("^ {0}{1}", NewRow("HeaderText"), Dev.DeviceNumber + 1))
                        NewRow("MobileHeaderText") = If(NewRow("MobileHeaderText") = "0", "~" & (Dev.DeviceNumber + 1).ToString, String.Format("^ {0}{1}", NewRow("MobileHeaderText"), Dev.DeviceNumber + 1))
                    Else
                        NewRow("HeaderText") = If(NewRow("HeaderText") = "0", (Dev.DeviceNumber + 1).ToString, String.Format("{0}{1}", NewRow("HeaderText"), Dev.DeviceNumber + 1))
                        NewRow("MobileHeaderText") = If(NewRow("MobileHeaderText") = "0", (Dev.DeviceNumber + 1).ToString, String.Format("{0}{1}", NewRow("MobileHeaderText"), Dev.DeviceNumber + 1))
                    End If
                    NewRow.Item("FromCol") = ColumnIndex
                    NewRow.Item("ToCol") = ColumnIndex
                    ' Inserting after the template at increasing offsets keeps the new rows in
                    ' device order; the template itself is removed afterwards.
                    Me.MetadataTable.Rows.InsertAt(NewRow, rowIndex + 1 + increase(index))
                    ColIndex += 1
                Next
                ' A template replaced by N rows adds N - 1 columns in net, which is the shift
                ' carried to the next template.
                ColIndex -= 1
                Me.MetadataTable.Rows.RemoveAt(rowIndex)
            Catch ex As Exception
                WriteErrorToFile("LevelsOfVentilation", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
                Return False
            End Try
        Next
        Return True
    End Function
    ''' <summary>
    ''' Only when tunnel levels exist: with wind chill enabled, the secondary entry covers the diff
    ''' field from the first tunnel row to the last row; otherwise it covers only the first tunnel
    ''' row. The diff field name is read from the metadata row at position DIFF_COLUMN.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            If m_objProgramSetup.FirstTunnelLevel > 0 Then
                If m_objSysVentilationLevels.EnableWindChill Then
                    Dim tempDiff As String = MetadataTable.Rows(DIFF_COLUMN)("FieldName")
                    Me.CleanSecondaryMDTTable()
                    Me.AddRowToSecondaryMDTTable(m_objProgramSetup.FirstTunnelLevel - 1, m_intTableTotalRows - 1, "", "", "", tempDiff, "", "")
                Else
                    Dim tempDiff As String = MetadataTable.Rows(DIFF_COLUMN)("FieldName")
                    Me.CleanSecondaryMDTTable()
                    Me.AddRowToSecondaryMDTTable(m_objProgramSetup.FirstTunnelLevel - 1, m_objProgramSetup.FirstTunnelLevel - 1, "", "", "", tempDiff, "", "")
                End If
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("LevelsOfVentilation", "PrepareSecondaryMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the allowed range for a cell, with min and max both "0" for unvalidated columns. In
    ''' the diff column the minimum is the largest diff above the row within its own part of the
    ''' table, so diffs do not decrease downward. For example, with FirstTunnelLevel 10, row 5 gets
    ''' the maximum of rows 0 to 4, row 10 gets 0, and row 12 gets the maximum of rows 10 and 11.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As System.Data.DataTable, UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        WriteLoggerFile("LevelsOfVentilation", "GetMinMaxValue", 0, 0, String.Format("Column number: {0}", col_num))
        m_objNumricMinMaxValue.MaxValue = "0"
        m_objNumricMinMaxValue.MinValue = "0"
        m_objNumricMinMaxValue.Message = ""
        If Not m_listColumnsToValidate.Contains(col_num) Then
            Return m_objNumricMinMaxValue
        End If
        If ByWeight() Then
            SetDiffBoundaries()
        Else
            Select Case col_num
                Case ON_COLUMN, OFF_COLUMN
                    m_objNumricMinMaxValue.MaxValue = ON_MAX_VAL
                    If col_num = OFF_COLUMN Then
                        m_objNumricMinMaxValue.MaxValue = OFF_MAX_VAL
                    End If
                Case DIFF_COLUMN
                    ' Without tunnel levels, each row's minimum is simply the value in the row
                    ' above, and row 0 starts at 0.
                    If m_objProgramSetup.FirstTunnelLevel = 0 Or row_num = 0 Then
                        If row_num = 0 Then
                            m_objNumricMinMaxValue.MinValue = 0
                        Else
                            m_objNumricMinMaxValue.MinValue = dt_table(row_num - 1)(col_num)
                        End If
                    Else
                        Dim i As Byte
                        If row_num < m_objProgramSetup.FirstTunnelLevel - 1 Then
                            m_objNumricMinMaxValue.MinValue = dt_table(0)(col_num)
                            For i = 1 To row_num - 1
                                If Convert.ToDecimal(m_objNumricMinMaxValue.MinValue) < Convert.ToDecimal(dt_table(i)(col_num)) Then
                                    m_objNumricMinMaxValue.MinValue = dt_table(i)(col_num)
                                End If
                            Next
                        Else
                            If (row_num = m_objProgramSetup.FirstTunnelLevel) Then
                                m_objNumricMinMaxValue.MinValue = 0
                            Else
                                m_objNumricMinMaxValue.MinValue = dt_table(m_objProgramSetup.FirstTunnelLevel)(col_num)
                            End If
                            For i = m_objProgramSetup.FirstTunnelLevel + 1 To row_num - 1
                                If Convert.ToDecimal(m_objNumricMinMaxValue.MinValue) < Convert.ToDecimal(dt_table(i)(col_num)) Then
                                    m_objNumricMinMaxValue.MinValue = dt_table(i)(col_num)
                                End If
                            Next
                        End If
                    End If
                    ' The upper bound is 55.5 converted to view units.
                    m_objNumricMinMaxValue.MaxValue = DiffToView(55.5)
            End Select
        End If
        Return m_objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' Used in weight mode: the full 0 to 55.5 range in view units, with no dependence on other
    ''' rows.
    ''' </summary>
    Private Sub SetDiffBoundaries()
        m_objNumricMinMaxValue.MinValue = DiffToView(0)
        m_objNumricMinMaxValue.MaxValue = DiffToView(55.5)
    End Sub
    ''' <summary>
    ''' Rejects a cell whose pre-edit value is null, empty, negative or non-numeric. It logs the
    ''' failure, restores the cell from help_array and returns False.
    ''' </summary>
    Private Function CheckGeneralValidaionOK(row_num As Integer, col_num As Integer, ByRef TableDataBeforeChange As DataTable) As Boolean
        Try
            Dim valueBeforeChange As Object = TableDataBeforeChange.Rows(row_num)(col_num)
            If IsDBNull(valueBeforeChange) Then
                Throw New Exception("value is NULL.")
            End If
            If valueBeforeChange.ToString = "" Then
                Throw New Exception("value is empty string.")
            End If
            If CheckMinus(valueBeforeChange) = False Or IsNumeric(valueBeforeChange) = False Then
                Throw New Exception
            End If
            Return True
        Catch ex As Exception
            WriteErrorToFile("LevelsOfVentilation", "CheckGeneralValidaionOK", m_intControllerID, m_intTableCommandID, ex.ToString)
            TableDataBeforeChange.Rows(row_num)(col_num) = CType(help_array, Object(,))(row_num, col_num)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Validates one edited cell on a copy of the table and reports the changes to apply. On and
    ''' off values and fan states that pass are stored at once in the working level, and the level's
    ''' CFM is recomputed so the capacity cell reflects the edit.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult
        Dim MaxVal As Object = 0
        Dim CapacityData As Object = 0
        m_structLevelCompleteInfo = m_objListAllLevelsData(row_num)
        Try
            m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
            m_objCheckValidationResult.ErrorMsg = ""
            If CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR Then
                Return m_objCheckValidationResult
            End If
            If value.ToString = "" Then
                ' An empty or invalid value puts the last accepted value back in the copy, but
                ' checking continues below.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = CType(help_array, Object(,))(row_num, col_num)
            End If
            If CheckMinus(value) = False Or IsNumeric(value) = False Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = CType(help_array, Object(,))(row_num, col_num)
            End If
            ' Select Case takes the first match, so in weight mode, where DIFF_COLUMN is 2 like
            ' OFF_COLUMN, column 2 is checked as a diff.
            Select Case col_num
                Case DIFF_COLUMN
                    CheckDIFF(value, row_num, col_num, m_objCheckValidationResult.CheckValidationChanges)
                Case ON_COLUMN
                    MaxVal = ON_MAX_VAL
                    If CheckOnOFF(value, row_num, col_num, m_objCheckValidationResult.CheckValidationChanges, MaxVal).ErrorCode = CheckValidErrorCodes.NO_ERROR Then
                        m_structLevelCompleteInfo.LevelOnSeconds = CShort(value)
                    End If
                Case OFF_COLUMN
                    MaxVal = OFF_MAX_VAL
                    If CheckOnOFF(value, row_num, col_num, m_objCheckValidationResult.CheckValidationChanges, MaxVal).ErrorCode = CheckValidErrorCodes.NO_ERROR Then
                        m_structLevelCompleteInfo.LevelOffSeconds = CShort(value)
                    End If
            End Select
            If col_num >= m_devicesStartingColumn Then
                ' The value is cast to a FanCycleState and written into the array by its offset
                ' from the first fan column.
                m_structLevelCompleteInfo.ControllerData.mFansCycleStateInfo(col_num - m_devicesStartingColumn).CycleState = CType(value, FanCycleState)
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            End If

            ' CalculateLevelCFM points m_structLevelCompleteInfo at this same row, so the total is
            ' stored on the list's level object.
            m_structLevelCompleteInfo.LevelTotalCapacity = CalculateLevelCFM(row_num, m_objListAllLevelsData)
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(CFM_COLUMN) = m_structLevelCompleteInfo.LevelTotalCapacity
            Return m_objCheckValidationResult
        Catch ex As Exception
            WriteErrorToFile("LevelsOfVentilation", "CheckValidation", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return m_objCheckValidationResult
        End Try
    End Function
    ''' <summary>
    ''' Checks a diff against the same per-part minimum as GetMinMaxValue and the 55.5 maximum in
    ''' view units. When the value passes, it is written and becomes the new help_array value; when
    ''' it fails, the error is set with its bounds and the previous value is restored.
    ''' </summary>
    Public Function CheckDIFF(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim MinVal As Object = 0
        Dim MaxVal As Object = 0
        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        If m_objProgramSetup.FirstTunnelLevel = 0 Or row_num = 0 Then
            If row_num = 0 Then
                MinVal = 0
            Else
                MinVal = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
            End If
        Else
            Dim i As Byte
            If row_num < m_objProgramSetup.FirstTunnelLevel - 1 Then
                MinVal = m_objCheckValidationResult.CheckValidationChanges.Rows(0)(col_num)
                For i = 1 To row_num - 1
                    ' The comparison is late-bound between the cell objects, so its result depends
                    ' on the types stored in the cells.
                    If MinVal < m_objCheckValidationResult.CheckValidationChanges.Rows(i)(col_num) Then
                        MinVal = m_objCheckValidationResult.CheckValidationChanges.Rows(i)(col_num)
                    End If
                Next
            Else
                If (row_num = m_objProgramSetup.FirstTunnelLevel) Then
                    MinVal = 0
                Else
                    MinVal = m_objCheckValidationResult.CheckValidationChanges.Rows(m_objProgramSetup.FirstTunnelLevel)(col_num)
                End If
                For i = m_objProgramSetup.FirstTunnelLevel + 1 To row_num - 1
                    If MinVal < m_objCheckValidationResult.CheckValidationChanges.Rows(i)(col_num) Then
                        MinVal = m_objCheckValidationResult.CheckValidationChanges.Rows(i)(col_num)
                    End If
                Next
            End If
        End If

        MaxVal = DiffToView(55.5)
        If CheckMinMaxValue(value, MinVal, MaxVal) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = String.Format("{0:0.0}", value)
            CType(help_array, Object(,))(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
        Else
            m_objCheckValidationResult.SetError(MinVal, MaxVal, CheckValidErrorCodes.CHECK_VALID_ERROR, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = String.Format("{0:0.0}", CType(help_array, Object(,))(row_num, col_num))
        End If
        Return m_objCheckValidationResult
    End Function
    ''' <summary>
    ''' Same rules as CheckDIFF, applied directly to the grid without producing a result object; a
    ''' rejected value is silently restored from help_array.
    ''' </summary>
    Private Sub ValidateDIFF(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim MinVal As Object = 0
        Dim MaxVal As Object = 0
        Dim FieldValue As Object = dg_table.Item(row_num, col_num)
        If m_objProgramSetup.FirstTunnelLevel = 0 Or row_num = 0 Then
            If row_num = 0 Then
                MinVal = 0
            Else
                MinVal = dg_table.Item(row_num - 1, col_num)
            End If
        Else
            Dim i As Byte
            If row_num < m_objProgramSetup.FirstTunnelLevel - 1 Then
                MinVal = dg_table.Item(0, col_num)
                For i = 1 To row_num - 1
                    If MinVal < dg_table.Item(i, col_num) Then
                        MinVal = CSng(dg_table.Item(i, col_num))
                    End If
                Next
            Else
                ' CInt rounds this starting minimum to a whole number using banker's rounding, so
                ' a diff of 2.5 gives 2.
                MinVal = CInt(dg_table.Item(m_objProgramSetup.FirstTunnelLevel, col_num))
                For i = m_objProgramSetup.FirstTunnelLevel + 1 To row_num - 1
                    If MinVal < dg_table.Item(i, col_num) Then
                        MinVal = dg_table.Item(i, col_num)
                    End If
                Next
            End If
        End If
        MaxVal = DiffToView(55.5)
        If CheckMinMaxValue(FieldValue, MinVal, MaxVal) Then
            dg_table.Item(row_num, col_num) = String.Format("{0:0.0}", FieldValue)
            CType(help_array, Object(,))(row_num, col_num) = dg_table.Item(row_num, col_num)
        Else
            dg_table.Item(row_num, col_num) = String.Format("{0:0.0}", CType(help_array, Object(,))(row_num, col_num))
        End If
    End Sub
    ''' <summary>
    ''' Accepts 0 up to MaxVal and writes the value with no decimals; a rejection sets an error and
    ''' restores the last accepted value.
    ''' </summary>
    Private Function CheckOnOFF(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable, MaxVal As Object) As CheckValidationResult
        Dim MinVal As Object = 0
        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        If CheckMinMaxValue(value, MinVal, MaxVal) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = String.Format("{0:0}", value)
            CType(help_array, Object(,))(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
        Else
            m_objCheckValidationResult.SetError(MinVal, MaxVal, CheckValidErrorCodes.CHECK_VALID_ERROR, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = String.Format("{0:0}", CType(help_array, Object(,))(row_num, col_num))
        End If
        Return m_objCheckValidationResult
    End Function
    ''' <summary>
    ''' Grid-level counterpart of CheckOnOFF, restoring from help_array without reporting an error.
    ''' </summary>
    Private Sub ValidateOnOFF(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable, maxVal As Object)
        Dim MinVal As Object = 0
        Dim FieldValue As Object = dg_table.Item(row_num, col_num)
        If CheckMinMaxValue(FieldValue, MinVal, maxVal) Then
            dg_table.Item(row_num, col_num) = String.Format("{0:0}", FieldValue)
            CType(help_array, Object(,))(row_num, col_num) = dg_table.Item(row_num, col_num)
        Else
            dg_table.Item(row_num, col_num) = String.Format("{0:0}", CType(help_array, Object(,))(row_num, col_num))
        End If
    End Sub
    ''' <summary>
    ''' The loop includes both ends, so NumberOfColumnToAdd + 1 columns are added, named from "4"
    ''' upward; each one increments the column total. Exceptions are ignored.
    ''' </summary>
    Protected Sub AddImageAndCalculatedDataCellsToGrid(ByRef dg_table As datagridDisplay, NumberOfColumnToAdd As Integer)
        Try
            For i As Integer = 0 To NumberOfColumnToAdd
                dg_table.TheDataGrid.Columns.Add(CStr(i + 4), CStr(i))
                MyBase.m_intTableTotalColumns += 1
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' A click on a fan cell advances that fan's state by one, recomputes the level, and queues
    ''' three refreshes for the clicked cell, the air capacity cell and the wind chill cell. The
    ''' action lists are cleared first, so only this click's updates are reported.
    ''' </summary>
    Protected Sub ChangeImages(ByVal GridData As DalnoMex.GridProperties)
        Dim row_num As Integer = GridData.EditedCellRow
        Dim col_num As Integer = GridData.EditedCellColumn
        Dim CycleState As FanCycleState
        Dim IsLevelStructureChanged As Boolean = False
        Dim DeviceID As Integer
        Try
            If m_objTableGridEventListObject(0).ActionColumns IsNot Nothing Then m_objTableGridEventListObject(0).ActionColumns.Clear()
            If m_objTableGridEventListObject(0).ActionRows IsNot Nothing Then m_objTableGridEventListObject(0).ActionRows.Clear()
            If m_objTableGridEventListObject(0).ActionData IsNot Nothing Then m_objTableGridEventListObject(0).ActionData.Clear()
            If col_num >= START_EXH_COL Then
                ' A column beyond the fan columns is not a key, so this lookup throws and the
                ' catch logs the row and column.
                DeviceID = m_listDevicesColumnsNumber(col_num)
                m_structLevelCompleteInfo = m_objListAllLevelsData(row_num)
                m_objListAllLevelsData.RemoveAt(row_num)
                IsLevelStructureChanged = True
                CycleState = m_structLevelCompleteInfo.DeviceCycleState(DeviceID)
                CycleState += 1
                ' With four enum values, Rotate (3) + 1 = 4 exceeds 3 and wraps to None.
                If CType(CycleState, Byte) > [Enum].GetValues(GetType(FanCycleState)).Length - 1 Then
                    CycleState = FanCycleState.None
                End If
                m_structLevelCompleteInfo.DeviceCycleState(DeviceID) = CycleState
                SetLevelDevicesData()
                m_objListAllLevelsData.Insert(row_num, m_structLevelCompleteInfo)
                m_objTableGridEventListObject(0).ActionColumns.AddRange({col_num, AIR_CAPACITY_COLUMN, WIND_CHILL_COLUMN})
                m_objTableGridEventListObject(0).ActionRows.AddRange({row_num, row_num, row_num})
                ' The chill text is formatted as max followed by min, for example "0-0.9".
                m_objTableGridEventListObject(0).ActionData.AddRange({PutImages(CType(CycleState, Byte)), m_structLevelCompleteInfo.LevelTotalCapacity, String.Concat(m_structLevelCompleteInfo.LevelChillRangeMax.ToString, "-", m_structLevelCompleteInfo.LevelChillRangeMin.ToString)})
            End If
        Catch ex As Exception
            If IsLevelStructureChanged Then
                m_objListAllLevelsData.Insert(row_num, m_structLevelCompleteInfo)
            End If
            WriteErrorToFile("LevelOfVentilation", "ChangeImages", 0, m_intTableCommandID, "RowIndex:" & row_num.ToString & ", ColumnIndex:" & col_num.ToString & ControlChars.NewLine & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The image index is the FanCycleState byte, so FanModeImages must hold one image per state in
    ''' enum order.
    ''' </summary>
    Protected Function PutImages(FanMode As Byte) As DataGridViewImageCell
        Dim imgCell As DataGridViewImageCell = New DataGridViewImageCell
        imgCell.Value = FanModeImages.Images(FanMode)
        Return imgCell
    End Function
    ''' <summary>
    ''' Chill range from air capacity per house dimension. For example, air_cap 2000000, dimension
    ''' 1000 and chill 28 give 2000 / 18.29 / 22.4 = 4.88, then (4.88 - 3.3333) / 1.8 = 0.86. With
    ''' chill 49 the result falls below zero and is clamped to 0, so the MAX_CHILL result never
    ''' exceeds the MIN_CHILL result. A dimension of zero gives a non-finite Single result rather
    ''' than an exception.
    ''' </summary>
    Protected Function UpdateChillrange(air_cap As Single, chill As Single) As Single
        Dim ret As Single = CSng(((air_cap / m_sngHouseDimention / (18.29) / (chill / 1.25)) - 3.3333) / 1.8)
        If ret < 0 Then
            ret = 0
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Recomputes the derived totals of m_structLevelCompleteInfo from zero: every fan's capacity,
    ''' then the rotate average, then the chill range. Chill ranges are updated only for tunnel
    ''' levels; other levels keep their previous values.
    ''' </summary>
    Protected Sub SetLevelDevicesData()
        m_structLevelCompleteInfo.LevelContainsDevicesInRotateMode = False
        m_structLevelCompleteInfo.LevelTotalRotatesCapacity = 0
        m_structLevelCompleteInfo.LevelTotalCapacity = 0
        m_structLevelCompleteInfo.LevelTotalDeviceInRotateMode = 0
        For k As Integer = 0 To m_listIntDevicesID.Count - 1
            CalculateLevelAirCapacity(m_listIntDevicesID(k))
        Next
        CalculateLevelAirCapacityForRotateMode()
        If m_structLevelCompleteInfo.IsTunnelLevel Then
            m_structLevelCompleteInfo.LevelChillRangeMin = DiffToView(UpdateChillrange(CapacityToTransmit(m_structLevelCompleteInfo.LevelTotalCapacity), MIN_CHILL))
            m_structLevelCompleteInfo.LevelChillRangeMax = DiffToView(UpdateChillrange(CapacityToTransmit(m_structLevelCompleteInfo.LevelTotalCapacity), MAX_CHILL))
        End If
    End Sub
    Private Sub CalculateLevelAirCapacity(DeviceID As Integer)
        Dim DeviceCycleSate As FanCycleState = m_structLevelCompleteInfo.DeviceCycleState(DeviceID)
        Dim DeviceCapacity As Integer = CalculateDeviceAirCapacity(DeviceID)
        ' DeviceCapacity enters a bitwise And with the Boolean (True is -1), so a Rotate fan
        ' counts as rotating only with nonzero capacity; -1 And 500 = 500 is true, while a 0
        ' capacity falls to the Else branch and adds nothing.
        If (DeviceCycleSate = FanCycleState.Rotate) And DeviceCapacity Then
            m_structLevelCompleteInfo.LevelContainsDevicesInRotateMode = True
            m_structLevelCompleteInfo.LevelTotalRotatesCapacity += DeviceCapacity
            m_structLevelCompleteInfo.LevelTotalDeviceInRotateMode += 1
        Else
            m_structLevelCompleteInfo.LevelTotalCapacity += DeviceCapacity
        End If
    End Sub
    Private Sub CalculateLevelAirCapacityForRotateMode()
        If m_structLevelCompleteInfo.LevelContainsDevicesInRotateMode Then
            ' The divisor counts only rotating fans with nonzero capacity, and the flag guarantees
            ' there is at least one.
            m_structLevelCompleteInfo.LevelTotalCapacity += (m_structLevelCompleteInfo.LevelTotalRotatesCapacity / m_structLevelCompleteInfo.LevelTotalDeviceInRotateMode)
        End If
    End Sub
    ''' <summary>
    ''' Starts from the fan's configured capacity. ButterflyController fans instead use a fan
    ''' profile curve from drive type, level pressure index and speed percentage; in versions 2 and
    ''' above, Ventus_Controller fans are scaled by their percentage, so 1000 at 60 becomes 600. The
    ''' state then applies: None gives 0, Cycle and Rotate are scaled by on time, and Continues is
    ''' unchanged.
    ''' </summary>
    Protected Function CalculateDeviceAirCapacity(DeviceID As Integer) As Integer
        Dim DeviceCalcCapacity As Integer
        Dim DeviceCardType As CARD_KIND = m_objDevicesGroupsManager.GetDeviceCardType(DeviceID)
        Dim FanSpeed As Integer
        DeviceCalcCapacity = m_objProgramSetup.FanCapacity(DeviceID)
        If DeviceCardType = CARD_KIND.ButterflyController Then
            FanSpeed = m_structLevelCompleteInfo(DeviceID)
            Dim profileNumber As Short = 0
            Dim maxSpeed As Integer = 0
            Dim minSpeed As Integer = 0
            Dim munterFan As New JalberaDriveFanAirCapCalc
            For i As Integer = 0 To m_objJalberaDrive.JalberaDriveList.Count - 1
                If DeviceID = m_objJalberaDrive.JalberaDriveList(i).FanDev Then
                    ' If several drive entries match the fan, the last one sets the profile.
                    profileNumber = m_objJalberaDrive.JalberaDriveList(i).FanType
                End If
            Next
            ' Indexed by LevelNumber - 1, so the level must carry its number from 1 to 30, as the
            ' receive routines set it.
            Dim pressureIndex = m_objSpeedFanLevels.PressureList(m_structLevelCompleteInfo.LevelNumber - 1)
            Dim fanCode = m_objSpeedFanLevels.FansCodeList(m_structLevelCompleteInfo.LevelNumber - 1)
            DeviceCalcCapacity = munterFan.GetFanProfile_CFM(CByte(profileNumber), CByte(pressureIndex), FanSpeed)
        End If
        If Table_Version >= 2 Then
            If DeviceCardType = CARD_KIND.Ventus_Controller Then
                Dim ventusActualPercent As Byte = CByte(m_structLevelCompleteInfo(DeviceID))
                DeviceCalcCapacity = DeviceCalcCapacity * (ventusActualPercent / 100)
            End If
        End If
        Select Case m_structLevelCompleteInfo.DeviceCycleState(DeviceID)
            Case FanCycleState.None
                DeviceCalcCapacity = 0
            Case FanCycleState.Cycle, FanCycleState.Rotate
                DeviceCalcCapacity = CalculateAirCapacityByCycleTime(DeviceCalcCapacity)
        End Select
        Return DeviceCalcCapacity
    End Function

    ''' <summary>
    ''' Scales capacity by on-time fraction. With cycle time 0: capacity 1000, on 30 and off 90 give
    ''' 1000 × 30 / 120 = 250, and on + off = 0 gives 0. With cycle time 120 and on 30: 1000 × 30 /
    ''' 120 = 250, or 1000 × (120 - off) / 120 in weight mode. An on time at or above the cycle time
    ''' leaves capacity whole.
    ''' </summary>
    Private Function CalculateAirCapacityByCycleTime(DeviceCalcCapacity As Integer) As Integer
        If m_intCycleTime = 0 Then
            If m_structLevelCompleteInfo.LevelOnSeconds + m_structLevelCompleteInfo.LevelOffSeconds = 0 Then
                DeviceCalcCapacity = 0
            Else
                DeviceCalcCapacity = DeviceCalcCapacity * (m_structLevelCompleteInfo.LevelOnSeconds / (m_structLevelCompleteInfo.LevelOnSeconds + m_structLevelCompleteInfo.LevelOffSeconds))
            End If
        Else
            If m_structLevelCompleteInfo.LevelOnSeconds < m_intCycleTime Then
                If ByWeight() Then
                    DeviceCalcCapacity = DeviceCalcCapacity * ((m_intCycleTime - m_structLevelCompleteInfo.LevelOffSeconds) / m_intCycleTime)
                Else
                    DeviceCalcCapacity = DeviceCalcCapacity * (m_structLevelCompleteInfo.LevelOnSeconds / m_intCycleTime)
                End If
            End If
        End If
        Return DeviceCalcCapacity
    End Function

    ''' <summary>
    ''' Weight mode hides the on and off columns and gives diff bounds to every validated column.
    ''' </summary>
    Private Function ByWeight() As Boolean
        Return m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CM_ByWeight
    End Function
    ''' <summary>
    ''' Classifies a fan column by its device's group: "TunnelFan" gives TUNNEL and any other group
    ''' gives EXHAUST.
    ''' </summary>
    Private Function DeviceIS(Column As Short) As Short
        If Not m_listDevicesColumnsNumber.ContainsKey(Column) Then Return DEVICe_NOT_EXIST
        Dim DeviceID As Integer = m_listDevicesColumnsNumber(Column)
        If m_objDevicesGroupsManager.GroupKeyName(DeviceID) = "TunnelFan" Then
            Return TUNNEL
        Else
            Return EXHAUST
        End If
    End Function
    ''' <summary>
    ''' Colors each fan column header by group. Every column comes from the map's own keys, so
    ''' DeviceIS never returns DEVICe_NOT_EXIST here.
    ''' </summary>
    Private Sub PaintDevicesColumns(ByRef dg_table As datagridDisplay)
        Try
            Dim ColNumber As Short
            Dim deviceNumber As Short
            Dim deviceIs As Short
            For deviceIndex As Integer = 0 To m_listDevicesColumnsNumber.Count - 1
                ColNumber = m_listDevicesColumnsNumber.Keys(deviceIndex)
                deviceNumber = m_listDevicesColumnsNumber(ColNumber)
                deviceIs = Me.DeviceIS(ColNumber)
                dg_table.TheDataGrid.Columns(ColNumber).HeaderCell.Style.BackColor = DEVICE_COLUMN_COLOR(deviceIs)
            Next
        Catch ex As Exception
            WriteErrorToFile("LevelsOfVentilation", "PaintDevicesColumns", m_intControllerID, m_intTableCommandID, "While Showing Tunnel Tunnels" & ControlChars.NewLine & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' After a successful send, the snapshot is set to what was sent, so the next grid refill shows
    ''' it. After a failure the old snapshot stays, and the next refill drops the unsent edits.
    ''' </summary>
    Public Overrides Function TransmitData(primary As Byte, offset As UShort) As Boolean
        Dim result As Boolean = TransmitData(primary, offset, MyBase.TableDelayTime)
        If result Then
            m_objListAllLevelsDataClone = DeepClone(m_objListAllLevelsData)
        End If
        Return result
    End Function
End Class
