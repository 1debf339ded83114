' Reads the controller's main-screen table into conv_buf and decodes it into the display values
' and device readings shown on the dashboard. ReadMainScreen fills conv_buf first, either from the
' controller or from ReadData when working offline. CopyData then decodes the status block from
' index 1 into m_structDashBoard and adds the actual and programmed EC, pH and flow values to the
' chart data. ReadDeviceData decodes relay records and then sensor records into cDeviceValue
' objects, and rolls back to the last good list when any step fails. The read-only properties
' format the stored raw fields for the view, and two change-detection properties update their
' stored reference values each time they are read.
Imports DalnoMex
Public Class DashBoard
    Inherits cIrriProTable

#Region "Constants"

    Protected Const NET_ALARM_SIZE As Byte = 12
    Private Const SIGNATURE_DATA_SIZE As Byte = 12
    Private Const TOTAL_EMERGENCY_CARD As Byte = 2
#End Region

    Public CurrentLanguage As Lang
    Private Const NEW_NMC64_OUTPUT_QTY As Integer = 17
    Private Const NEW_NMC64_QTY_MAIN_VALVE As Integer = 5
    Private Const NEW_NMC64_PUMP_QUANTITY As Integer = 5
    Private Const NEW_NMC64_FLUSHING_QTY As Integer = 3
    Private Const NEW_NMC64_VALVE_QTY As Integer = 3

    ''' <summary>
    ''' Created in InitializeTable; SignaturesHasChanged compares its
    ''' m_structDashboardStatuses.signaturedChangedFlag against m_intSignatureReference.
    ''' </summary>
    Public m_objMain_Screen_Statuses As MainScreenStatuses
    ''' <summary>
    ''' Created in InitializeTable and passed to GetCommandSize right after, so InitializeTable must
    ''' run before anything that relies on that size.
    ''' </summary>
    Public m_objEC_PH_Status As HK_EC_PH_Status
    ''' <summary>
    ''' Holds the decoded status object, the live and last-good device lists, and the chart data;
    ''' created once in the constructor and refilled by each CopyData or ReadDeviceData call.
    ''' </summary>
    Public m_structDashBoard As DashBoard_Struct
    Private tmpValue As Object
    Private m_arrayByteBufferForBlock As Byte()
    ''' <summary>
    ''' Number of sensor records ReadSensorsPart decodes on its current call; it is recomputed at
    ''' the start of every call.
    ''' </summary>
    Protected Count_Without_Scale_Card As Short
    Private _m_arraySngTotalFeedInventory As Short
    ''' <summary>
    ''' Last signature flag value seen by SignaturesHasChanged; 0 means no value has been recorded
    ''' yet, and the next read only records one.
    ''' </summary>
    Protected m_intSignatureReference As Integer = 0
    ''' <summary>
    ''' Exception from the latest device read, or Nothing on success; ReadDeviceData's Finally block
    ''' uses it to choose between keeping the new list and restoring the snapshot.
    ''' </summary>
    Protected m_StringExc As Exception = Nothing
    ''' <summary>
    ''' Expected as hour and minute text joined by a colon, as Hour and Minute split it.
    ''' </summary>
    Protected m_strTimeStatusBar As String

#Region "Get Properties"

    Public ReadOnly Property Sequence() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Sequence
        End Get
    End Property

    Public ReadOnly Property Cycle_Prog() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Cycle_Prog
        End Get
    End Property

    Public ReadOnly Property Cycle_Act() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Cycle_Act
        End Get
    End Property

    Public ReadOnly Property Active_Order() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Active_Order
        End Get
    End Property

    ''' <summary>
    ''' Ddate holds three bytes, decoded in order by ReadStatusAndInfoData, and
    ''' FromDateArrayToDDMMYY turns them into the displayed date.
    ''' </summary>
    Public ReadOnly Property DDate() As String
        Get
            Return FromDateArrayToDDMMYY(m_structDashBoard.m_objDashBoardStatusAndInfoData.Ddate)
        End Get
    End Property

    ''' <summary>
    ''' Pump1 to Pump6 map to the fixed indexes 0 to 5 of the six-element Pump array; the byte is
    ''' returned as its decimal text.
    ''' </summary>
    Public ReadOnly Property Pump1() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(0)
        End Get
    End Property

    Public ReadOnly Property Pump2() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(1)
        End Get
    End Property

    Public ReadOnly Property Pump3() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(2)
        End Get
    End Property

    Public ReadOnly Property Pump4() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(3)
        End Get
    End Property

    Public ReadOnly Property Pump5() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(4)
        End Get
    End Property

    Public ReadOnly Property Pump6() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(5)
        End Get
    End Property

    ''' <summary>
    ''' Main_Valve1 to Main_Valve6 map to indexes 0 to 5 of Main_Valve, which also has six elements.
    ''' </summary>
    Public ReadOnly Property Main_Valve1() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(0)
        End Get
    End Property

    Public ReadOnly Property Main_Valve2() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(1)
        End Get
    End Property

    Public ReadOnly Property Main_Valve3() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(2)
        End Get
    End Property

    Public ReadOnly Property Main_Valve4() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(3)
        End Get
    End Property

    Public ReadOnly Property Main_Valve5() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(4)
        End Get
    End Property

    Public ReadOnly Property Main_Valve6() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(5)
        End Get
    End Property

    ''' <summary>
    ''' Valve1 to Valve4 cover all four elements of Valve, whose declared upper bound is 3.
    ''' </summary>
    Public ReadOnly Property Valve1() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve(0)
        End Get
    End Property

    Public ReadOnly Property Valve2() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve(1)
        End Get
    End Property

    Public ReadOnly Property Valve3() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve(2)
        End Get
    End Property

    Public ReadOnly Property Valve4() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve(3)
        End Get
    End Property

    Public ReadOnly Property Valve_Prog() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve_Prog
        End Get
    End Property

    Public ReadOnly Property Fert_Prog() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Fert_Prog
        End Get
    End Property

    Public ReadOnly Property Next_Seq() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Next_Seq
        End Get
    End Property

    Public ReadOnly Property Dry_Cont() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Dry_Cont
        End Get
    End Property

    Public ReadOnly Property Rad_Sum() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Rad_Sum
        End Get
    End Property

    Public ReadOnly Property Manual_Prog() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Manual_Prog
        End Get
    End Property

    Public ReadOnly Property Pause() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Pause
        End Get
    End Property

    Public ReadOnly Property EC_Pre_Process() As String
        Get
            ' The raw byte passes through ECPHToView_Int, and CDbl plus FormatNumber then fix the
            ' result to one decimal in the current culture; for example "2.37" becomes "2.4". Text
            ' that is not numeric makes CDbl throw, and the converted text is then returned
            ' unchanged.
            Dim value As String = ECPHToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.EC_Pre_Process)
            Try
                Return FormatNumber(CDbl(value), 1)
            Catch ex As Exception
                Return value
            End Try
        End Get
    End Property

    Public ReadOnly Property Uncomp_Prog() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Uncomp_Prog
        End Get
    End Property

    Public ReadOnly Property Valves_In_Irrigation() As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.Valves_In_Irrigation
        End Get
    End Property

    Public ReadOnly Property Ec_Prog() As String
        Get
            ' Uses the same one-decimal formatting and the same fallback to the unformatted text
            ' as EC_Pre_Process.
            Dim value As String = ECPHToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.Ec_Prog)
            Try
                Return FormatNumber(CDbl(value), 1)
            Catch ex As Exception
                Return value
            End Try
        End Get
    End Property

    Public ReadOnly Property Ec_Act() As String
        Get
            ' Same formatting as Ec_Prog, applied to the measured EC.
            Dim value As String = ECPHToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.Ec_Act)
            Try
                Return FormatNumber(CDbl(value), 1)
            Catch ex As Exception
                Return value
            End Try
        End Get
    End Property

    Public ReadOnly Property Ph_Prog() As String
        Get
            ' pH uses the same converter and one-decimal formatting as EC.
            Dim value As String = ECPHToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.Ph_Prog)
            Try
                Return FormatNumber(CDbl(value), 1)
            Catch ex As Exception
                Return value
            End Try
        End Get
    End Property

    Public ReadOnly Property Ph_Act() As String
        Get
            ' Same formatting as Ph_Prog, applied to the measured pH.
            Dim value As String = ECPHToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.Ph_Act)
            Try
                Return FormatNumber(CDbl(value), 1)
            Catch ex As Exception
                Return value
            End Try
        End Get
    End Property

    Public ReadOnly Property Flow() As String
        Get
            ' A value of -1 marks a missing flow reading and is shown as dashes instead of being
            ' passed to FormattedWaterToView.
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.Flow = -1 Then
                Return "- - -"
            End If
            Return FormattedWaterToView(m_structDashBoard.m_objDashBoardStatusAndInfoData.Flow)
        End Get
    End Property

    Public ReadOnly Property Flow_nom() As String
        Get
            ' Same -1 marker and dashes as Flow, applied to the nominal flow.
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.Flow_nom = -1 Then
                Return "- - -"
            End If
            Return FormattedWaterToView(m_structDashBoard.m_objDashBoardStatusAndInfoData.Flow_nom)
        End Get
    End Property

    Public ReadOnly Property Water_Mode() As String
        Get
            ' Returned as the decimal text of the mode byte, which is why Water_Left compares it
            ' with the strings "0" and "1".
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.mode
        End Get
    End Property

    Public ReadOnly Property Water_Prg_Qty() As String
        Get
            Return FormattedWaterToView(m_structDashBoard.m_objDashBoardStatusAndInfoData.water_prg_qty)
        End Get
    End Property

    Public ReadOnly Property Water_Act_Qty() As String
        Get
            Return FormattedWaterToView(m_structDashBoard.m_objDashBoardStatusAndInfoData.water_act_qty)
        End Get
    End Property

    Public ReadOnly Property Water_Left() As String
        Get
            ' Mode "1" means water_left holds seconds, so it is shown as a duration; for example
            ' 3725 is 1 h 2 min 5 s. Mode "0" and every other mode are treated as a water
            ' quantity.
            If Water_Mode = "0" Then
                Return FormattedWaterToView(m_structDashBoard.m_objDashBoardStatusAndInfoData.water_left)
            ElseIf Water_Mode = "1" Then
                Return FromSecondsToHHMMSS(m_structDashBoard.m_objDashBoardStatusAndInfoData.water_left)
            Else
                Return FormattedWaterToView(m_structDashBoard.m_objDashBoardStatusAndInfoData.water_left)
            End If
        End Get
    End Property

    Public ReadOnly Property Water_Prg_Time() As String
        Get
            Return FromSecondsToHHMMSS(m_structDashBoard.m_objDashBoardStatusAndInfoData.water_prg_time)
        End Get
    End Property

    Public ReadOnly Property Water_Act_Time() As String
        Get
            Return FromSecondsToHHMMSS(m_structDashBoard.m_objDashBoardStatusAndInfoData.water_act_time)
        End Get
    End Property

    Public ReadOnly Property Next_Seq_Time() As String
        Get
            Return FromSecondsToHHMMSS(m_structDashBoard.m_objDashBoardStatusAndInfoData.Next_Seq_Time)
        End Get
    End Property

    Public ReadOnly Property Remaining_Time() As String
        Get
            Return FromSecondsToHHMMSS(m_structDashBoard.m_objDashBoardStatusAndInfoData.Remaining_Time)
        End Get
    End Property

    Public ReadOnly Property Outside_Temperature() As String
        Get
            Return IrrigationViewConverters.TempToView_Int_N1(m_structDashBoard.m_objDashBoardStatusAndInfoData.Outside_Temperature)
        End Get
    End Property

    Public ReadOnly Property Avg_Temp() As String
        Get
            Return IrrigationViewConverters.TempToView_Int_N1(m_structDashBoard.m_objDashBoardStatusAndInfoData.Avg_Temp)
        End Get
    End Property

    Public ReadOnly Property Humidity() As String
        Get
            Return HumToView_Int_N1(m_structDashBoard.m_objDashBoardStatusAndInfoData.Humidity)
        End Get
    End Property

    Default Public ReadOnly Property DeviceValue(DeviceGroupName As String, Optional ByVal DeviceNumber As Short = 1) As String
        Get
            ' The three guards return an empty string when the list is empty, the group is
            ' missing, or the numbered device is missing, so the final lookup always has a match.
            If m_structDashBoard.m_listObjDevicesValues.Count = 0 Then Return ""
            If m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(Function(x) x.DeviceGroupName = DeviceGroupName) Is Nothing Then Return ""
            ' Callers count devices from 1, while stored DeviceNumber counts from 0; for example
            ' ("Temperature", 2) matches the entry whose DeviceNumber is 1.
            If m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(Function(x) x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber - 1) Is Nothing Then Return ""
            Return m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(Function(x) x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber - 1).Value
        End Get
    End Property

    Public ReadOnly Property TotalGroupActiveDevices(DeviceGroupName As String) As String
        Get

            If m_structDashBoard.m_listObjDevicesValues.Count = 0 Then Return ""
            If m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(Function(x) x.DeviceGroupName = DeviceGroupName) Is Nothing Then Return ""
            ' Counts entries in the group whose IsActive is True; the rule for IsActive depends on
            ' the card kind in cDeviceValue.
            Dim numberOfActiveDevices As Integer = (From x In m_structDashBoard.m_listObjDevicesValues Where x.DeviceGroupName = DeviceGroupName And x.IsActive).ToList().Count
            If numberOfActiveDevices = 0 Then
                ' When no device in an existing group is active, the method returns a language key
                ' instead of 0. Otherwise the count is returned as text, so three active devices
                ' give "3".
                Return "LangKey_Off"
            Else
                Return numberOfActiveDevices
            End If
        End Get
    End Property

    Public ReadOnly Property IsGroupDevicActive(DeviceGroupName As String, DeviceNumber As Short) As Boolean
        Get
            ' Unlike DeviceValue, the number is compared without the -1 shift. When nothing
            ' matches, FirstOrDefault returns Nothing and reading IsActive raises
            ' NullReferenceException, so callers must pass a group and number that exist.
            Return m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(Function(x) x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber).IsActive
        End Get
    End Property

    Public ReadOnly Property Time() As String
        Get
            Return FromSecondsToHHMMSS(m_structDashBoard.m_objDashBoardStatusAndInfoData.Time)
        End Get
    End Property

    Public ReadOnly Property TimeStatusBar() As String
        Get
            Return m_strTimeStatusBar
        End Get
    End Property

    Public ReadOnly Property Hour() As String
        Get
            ' Returns the text before the first colon; with no colon the whole string is returned.
            Return m_strTimeStatusBar.Split(":")(0)
        End Get
    End Property

    Public ReadOnly Property Minute() As String
        Get
            ' Returns the minute part only when there is exactly one colon: "12:30" gives "30",
            ' while "12:30:15" splits into three parts and gives "".
            If m_strTimeStatusBar.Split(":").Length = 2 Then
                Return m_strTimeStatusBar.Split(":")(1)
            End If
            Return ""
        End Get
    End Property

    Public ReadOnly Property RNBLSignature() As Byte
        Get
            ' Returns the reference recorded by SignaturesHasChanged, not the flag currently held
            ' in m_objMain_Screen_Statuses.
            Return m_intSignatureReference
        End Get
    End Property
    Public ReadOnly Property ControllerReadSignature() As Byte
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolSignatureHasChanged
        End Get
    End Property

    Public ReadOnly Property SignaturesHasChanged() As Boolean
        Get
            ' Reading this property changes m_intSignatureReference, so each change is reported to
            ' one read only. Trace: reference 0 and flag 5 leave the reference at 5 and return
            ' False; flag 7 then returns True; the next read with flag 7 returns False.
            If m_intSignatureReference <> m_objMain_Screen_Statuses.m_structDashboardStatuses.signaturedChangedFlag And Not m_intSignatureReference = 0 Then
                m_intSignatureReference = m_objMain_Screen_Statuses.m_structDashboardStatuses.signaturedChangedFlag
                Return True
            ElseIf m_intSignatureReference = 0 Then
                m_intSignatureReference = m_objMain_Screen_Statuses.m_structDashboardStatuses.signaturedChangedFlag
                Return False
            Else
                Return False
            End If
        End Get
    End Property




    Public Property IsSiren() As Boolean
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolIsSiren
        End Get
        Set(ByVal value As Boolean)
            m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolIsSiren = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0, so the first read of AlarmFlagHasChange reports True when the alarm flag is
    ''' already nonzero.
    ''' </summary>
    Private m_intAlarmReference As Integer = 0
    Public ReadOnly Property AlarmFlagHasChange() As Boolean
        Get
            ' The property stores the new flag on each difference, so a single change returns True
            ' once and later reads return False until the flag changes again.
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAlarmFlag <> m_intAlarmReference Then
                m_intAlarmReference = m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAlarmFlag
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property AlarmFlag() As Boolean
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAlarmFlag
        End Get
    End Property
    Public ReadOnly Property IsControllerLocked() As Boolean
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolIsControllerLocked
        End Get
    End Property

    Public ReadOnly Property CurrentUser() As Byte
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCurrentUser
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Converters that cDeviceValue.SetValue looks up by the keys "Temperature" and "Weight". A
    ''' missing key throws inside the cDeviceValue constructor, and the read loop's inner Catch then
    ''' handles it as a failed device.
    ''' </summary>
    Friend m_objValueConverterFunc As New Dictionary(Of String, Func(Of Object, Object))

    Public Sub New()
        ' Table command ID that ReadMainScreen sends with ReadMessage.
        m_intTableCommandID = 12
        m_structDashBoard = New DashBoard_Struct(m_enumTableVersion)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs first; the status objects are then replaced with new ones
        ' on every call.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objMain_Screen_Statuses = New MainScreenStatuses
        m_objEC_PH_Status = New HK_EC_PH_Status
        GetCommandSize(m_objEC_PH_Status)
    End Sub

    ''' <summary>
    ''' Reads the main screen block into conv_buf through the message assembly (offline, from the
    ''' table's file). Returns 0, the protocol's no-error code, or the error the assembly reports.
    ''' </summary>
    Public Function ReadMainScreen(ByVal Primary As Byte, ByVal ReloadProtocolConfig As Boolean) As Integer
        ' When working offline, ReadData's Boolean result is mapped to the same codes: True gives
        ' 0 and False gives -1.
        If WorksOffline Then Return If(ReadData(Primary), 0, -1)
        ' ReDim sets an upper bound, so conv_buf ends with m_intTotalTableDataSize + 1 elements; a
        ' size of 200 gives 201 bytes. The "<=" test grows the buffer whenever it is not already
        ' longer than the table size, and Preserve keeps the existing bytes.
        If conv_buf Is Nothing OrElse conv_buf.Length <= m_intTotalTableDataSize Then ReDim Preserve conv_buf(m_intTotalTableDataSize)
        If m_objCommunicationMessageAssembly.ReadMessage(conv_buf, Primary, m_intTableCommandID, CUShort(m_intTotalTableDataSize), 0US, CByte(m_enumTableVersion), 0, False, ReloadProtocolConfig) Then Return 0
        ' Any read failure returns the protocol error code reported by the message assembly,
        ' converted to Integer.
        Return CInt(m_objCommunicationMessageAssembly.GetProtocolError())
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Always decodes in the READ direction, whatever data_direction says. The literal 1 is
        ' passed ByRef, so VB passes a temporary copy and the advanced index is discarded after
        ' the call.
        ReadStatusAndInfoData(1, m_enumTableVersion)

        ' Runs after the decode so the chart receives this read's values; the -1 flow marker
        ' reaches the chart as it is, because only the Flow properties replace it.
        Add_EC_PH_Data_To_Chart_Arrays(m_structDashBoard)

        Utilities.WriteLoggerFile("DashBoard", "CopyData", m_intControllerID, 0, "after ReadStatusAndInfoData", 0, True)

    End Sub

    ''' <summary>
    ''' The parameter has the same name as the field and hides it; because it is passed ByRef, both
    ''' refer to the same object.
    ''' </summary>
    Private Sub Add_EC_PH_Data_To_Chart_Arrays(ByRef m_structDashBoard As DashBoard_Struct)
        m_structDashBoard.m_obj_Irrigation_Charts_Data.Add_Chart_Values(
            m_structDashBoard.m_objDashBoardStatusAndInfoData.Ec_Act,
            m_structDashBoard.m_objDashBoardStatusAndInfoData.Ph_Act,
            m_structDashBoard.m_objDashBoardStatusAndInfoData.Ec_Prog,
            m_structDashBoard.m_objDashBoardStatusAndInfoData.Ph_Prog,
            m_structDashBoard.m_objDashBoardStatusAndInfoData.Flow,
            m_structDashBoard.m_objDashBoardStatusAndInfoData.Flow_nom,
            length_unit
    )
    End Sub

#Region "Read Devices Sub"


    ''' <summary>
    ''' Relays and sensors share the ByRef index, so sensor decoding starts where the relay records
    ''' end.
    ''' </summary>
    Protected Sub ReadDeviceData(ByRef index As Integer)
        Try

            m_StringExc = Nothing
            ' The list is cleared before decoding so it holds only this read's devices, with the
            ' earlier snapshot still held in the helper list.
            m_structDashBoard.m_listObjDevicesValues.Clear()
            ReadRelaysPart(index)
            ReadSensorsPart(index)
        Catch ex As Exception
            m_StringExc = ex
            WriteErrorToFile("DashBoard", "ReadDeviceData", 0, 0, ex.Message)
        Finally
            If FirstLoad = True Then
                FirstLoad = False
            End If
            ' m_StringExc is also set by the inner Catch blocks, which do not rethrow, so a single
            ' bad device still counts as a failed read.
            If m_StringExc Is Nothing Then
                If Not m_structDashBoard.m_listObjDevicesValues.Count = 0 Then
                    ' After a successful, non-empty read the list is copied into a new list
                    ' through ToArray and ToList, so a later Clear on one list cannot empty the
                    ' other. An empty successful read leaves the old snapshot in place.
                    m_structDashBoard.m_listObjDevicesValuesHelper.Clear()
                    Dim TempListOfObjDevicesValues As DashBoard.cDeviceValue() = m_structDashBoard.m_listObjDevicesValues.ToArray()
                    m_structDashBoard.m_listObjDevicesValuesHelper = TempListOfObjDevicesValues.ToList()
                End If
            Else
                ' On failure the partly filled list is thrown away and replaced with a fresh copy
                ' of the last good snapshot.
                m_structDashBoard.m_listObjDevicesValues.Clear()
                Dim TempListOfObjDevicesValues As DashBoard.cDeviceValue() = m_structDashBoard.m_listObjDevicesValuesHelper.ToArray()
                m_structDashBoard.m_listObjDevicesValues = TempListOfObjDevicesValues.ToList()
            End If
        End Try
    End Sub

    Friend Sub ReadRelaysPart(ByRef index As Integer)

        ' Number of relay records expected in conv_buf; the loop reads exactly this many unless a
        ' device fails to parse.
        Dim TotalConnected As Short = m_objDevicesGroupsManager.TotalOutputDevicesConnectedForDisplay()
        Try
            For i As Integer = 0 To TotalConnected - 1

                Dim ControllerDeviceInfo As ControllerDevicesStatus = New ControllerDevicesStatus()

                ' Each relay record is a DeviceID followed by a Status, and this order must match
                ' the buffer.
                ElementConverterA(conv_buf, ControllerDeviceInfo.DeviceID, DataDirection.READ, index)
                ElementConverterA(conv_buf, ControllerDeviceInfo.Status, DataDirection.READ, index)
                Try


                    ' Group name and card kind come from the device ID through the groups manager;
                    ' they select the display rules in cDeviceValue.
                    Dim groupName As String = m_objDevicesGroupsManager.GroupKeyName(ControllerDeviceInfo.DeviceID)
                    Dim groupId As UInteger = m_objDevicesGroupsManager.GroupIDByDeviceID(ControllerDeviceInfo.DeviceID)
                    Dim deviceNumber As Short = m_objDevicesGroupsManager.DeviceNumber(ControllerDeviceInfo.DeviceID)
                    Dim cardKind As DalnoMex.CARD_KIND = m_objDevicesGroupsManager.GetDeviceCardType(ControllerDeviceInfo.DeviceID)

                    ' The relay status becomes the device's value, and ActiveZone 0 makes
                    ' mActiveZone False.
                    Dim deviceValue As New cDeviceValue(groupName, groupName, ControllerDeviceInfo.DeviceID, ControllerDeviceInfo.Status, 0, cardKind, "LangKey_On", "LangKey_Off", m_objValueConverterFunc)
                    m_structDashBoard.m_listObjDevicesValues.Add(deviceValue)
                Catch exc As Exception
                    m_StringExc = exc
                    WriteErrorToFile("MainScreen", "ReadRelaysPart", m_intControllerID, 0, "Failed To Parse the Follow Output Device ID:" & ControllerDeviceInfo.DeviceID)
                    Exit For
                End Try
            Next
        Catch exc As Exception
            ' Errors outside the per-device parsing are wrapped and rethrown to ReadDeviceData's
            ' Catch, which records them in m_StringExc.
            Throw New Exception("Failed To Read Relay Data:" & vbNewLine & exc.ToString())
        End Try

    End Sub

    Private Sub ReadSensorsPart(ByRef index As Integer)
        Try
            ' The number of sensor records is taken to be the number of devices without the
            ' Scale_w_T_H card kind.
            Count_Without_Scale_Card = m_objDevicesGroupsManager.GetNumberOfDevicesWithoutCard(DalnoMex.CARD_KIND.Scale_w_T_H)
            For i As Integer = 0 To Count_Without_Scale_Card - 1

                Dim ControllerDeviceInfo As ControllerSensorsStatus = New ControllerSensorsStatus()


                ' Each sensor record is a SensorID, a Value and an IsActiveZone byte, read in this
                ' order.
                ElementConverterA(conv_buf, ControllerDeviceInfo.SensorID, DataDirection.READ, index)
                ElementConverterA(conv_buf, ControllerDeviceInfo.Value, DataDirection.READ, index)
                ElementConverterA(conv_buf, ControllerDeviceInfo.IsActiveZone, DataDirection.READ, index)

                ' All three fields are read before this test, so a record with an ID of 0 or less
                ' still moves the index past its bytes and is then skipped.
                If ControllerDeviceInfo.SensorID <= 0 Then
                    Continue For
                End If
                Try
                    Dim groupName As String = m_objDevicesGroupsManager.GroupKeyName(ControllerDeviceInfo.SensorID)
                    Dim cardKind As CARD_KIND = m_objDevicesGroupsManager.GetDeviceCardType(ControllerDeviceInfo.SensorID)
                    Dim str As String = String.Format("GroupName: {0},   CardKind {1} SensorValueInfo.Value {2}", groupName, cardKind, ControllerDeviceInfo.Value)
                    Utilities.WriteLoggerFile("MainScreen", "ReadSensorsPart", m_intControllerID, 0, str, 0)
                    ' Sensors pass their real active-zone byte and use "PP_OFF" as the off text,
                    ' while relays use "LangKey_Off".
                    Dim deviceValue As New cDeviceValue(groupName, groupName, ControllerDeviceInfo.SensorID, ControllerDeviceInfo.Value, ControllerDeviceInfo.IsActiveZone, cardKind, "LangKey_On", "PP_OFF", m_objValueConverterFunc)
                    m_structDashBoard.m_listObjDevicesValues.Add(deviceValue)
                Catch exc As Exception
                    m_StringExc = exc
                    WriteErrorToFile("MainScreen", "ReadSensorsPart", m_intControllerID, 0, "Failed To Parse the Follow Input Device ID:" & ControllerDeviceInfo.SensorID)
                    Exit For
                End Try
            Next
        Catch exc As Exception
            Throw New Exception("Failed To Read Relay Data:" & vbNewLine & exc.ToString())
        End Try

    End Sub

    Protected Sub ReadStatusAndInfoData(ByRef index As Integer, ByVal table_version As TableVersion)
        ' Fields are decoded one after another in buffer order, each advancing index. The order
        ' differs from the declaration order in DashBoardStatusAndInfoData (Ddate comes after
        ' Valve_Prog, for example), so moving a single line shifts every later field.
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Sequence, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Cycle_Prog, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Cycle_Act, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Active_Order, DataDirection.READ, index)

        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(0), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(1), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(2), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(3), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(4), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Pump(5), DataDirection.READ, index)

        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(0), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(1), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(2), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(3), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(4), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Main_Valve(5), DataDirection.READ, index)


        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve(0), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve(1), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve(2), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve(3), DataDirection.READ, index)

        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Valve_Prog, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Ddate(0), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Ddate(1), DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Ddate(2), DataDirection.READ, index)

        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Fert_Prog, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Next_Seq, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Dry_Cont, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Rad_Sum, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Manual_Prog, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Pause, DataDirection.READ, index)

        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.EC_Pre_Process, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Uncomp_Prog, DataDirection.READ, index)

        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Valves_In_Irrigation, DataDirection.READ, index)

        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Ec_Prog, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Ec_Act, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Ph_Prog, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Ph_Act, DataDirection.READ, index)

        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Avg_Temp, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Humidity, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Flow, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Flow_nom, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Time, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Next_Seq_Time, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Remaining_Time, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Outside_Temperature, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.mode, DataDirection.READ, index)
        ' VB names are not case-sensitive, so Water_Prg_Qty here and the properties' water_prg_qty
        ' refer to the same field.
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Water_Prg_Qty, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Water_Act_Qty, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Water_Left, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Water_Prg_Time, DataDirection.READ, index)
        ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.Water_Act_Time, DataDirection.READ, index)

    End Sub


#End Region

#Region "DashBoardStatusAndInfoData Class"

    ''' <summary>
    ''' Fields decoded by ReadStatusAndInfoData. VB array declarations give the upper bound, so Pump
    ''' and Main_Valve hold six bytes each, Valve four, and Ddate three.
    ''' </summary>
    Public Class DashBoardStatusAndInfoData

        Public Sequence As Byte
        Public Cycle_Prog As Byte
        Public Cycle_Act As Byte
        Public Active_Order As Byte
        Public Pump(5) As Byte
        Public Main_Valve(5) As Byte
        Public Valve(3) As Byte
        Public Valve_Prog As Byte
        Public Ddate(2) As Byte
        Public Fert_Prog As Byte
        Public Next_Seq As Byte
        Public Dry_Cont As Byte
        Public Rad_Sum As Byte
        Public Manual_Prog As Byte
        Public Pause As Byte
        Public EC_Pre_Process As Byte
        Public Uncomp_Prog As Byte
        Public Valves_In_Irrigation As Byte
        Public Ec_Prog As Short
        Public Ec_Act As Short
        Public Ph_Prog As Short
        Public Ph_Act As Short
        Public Avg_Temp As Short
        Public Humidity As Short
        ''' <summary>
        ''' A value of -1 is the missing-reading marker that Flow and Flow_nom display as dashes.
        ''' </summary>
        Public Flow As Single
        Public Flow_nom As Single
        Public Time As Single
        Public Next_Seq_Time As Single
        Public Remaining_Time As Single
        Public Outside_Temperature As Single
        ''' <summary>
        ''' Selects how Water_Left formats water_left: "1" means seconds, any other value means a
        ''' quantity.
        ''' </summary>
        Public mode As Byte
        Public water_prg_qty As Single
        Public water_act_qty As Single
        Public water_left As Single
        Public water_prg_time As UInteger
        Public water_act_time As UInteger

    End Class

#End Region

#Region "Control Class"
    ''' <summary>
    ''' A single device reading whose display text is computed once, by SetValue in the constructor;
    ''' the class has no members that change it afterwards.
    ''' </summary>
    Public Class cDeviceValue
        Private Const NOT_CONNECTED As String = "- - -"
        Private mDeviceID As DalnoMex.DeviceID
        Private mGroupName As String
        Private mGroupNameForDisplay As String
        Private mValue As Object
        Private mValueForDisplay As String
        Private mActiveZone As Boolean
        Private mCardKind As DalnoMex.CARD_KIND
        ''' <summary>
        ''' The raw value that marks a disconnected device, chosen per group in SetValue; -999 is
        ''' the default.
        ''' </summary>
        Private mNotConnectedValue As Integer
        ''' <summary>
        ''' Index 0 holds the off text and index 1 the on text, so a status of 0 or 1 picks its
        ''' label directly.
        ''' </summary>
        Private mOnOff As New List(Of String)
        Private mDevider As Short
        Private mValueConvertor As Dictionary(Of String, Func(Of Object, Object))
        Sub New(ByVal GroupName As String, ByVal GroupNameForDisplay As String, ByVal ID As Integer, ByVal Value As Object, ByVal ActiveZone As Byte, ByVal CardKind As DalnoMex.CARD_KIND, ByVal OnString As String, ByVal offString As String, ByVal ValueConverterFunc As Dictionary(Of String, Func(Of Object, Object)))
            mDeviceID.DeviceID = ID
            mValue = Value
            mCardKind = CardKind
            mValueConvertor = ValueConverterFunc
            ' Adding off before on is what gives mOnOff its 0 = off, 1 = on layout that SetValue
            ' and IsActive rely on.
            mOnOff.AddRange(New String() {offString, OnString})
            mGroupName = GroupName
            mGroupNameForDisplay = GroupNameForDisplay
            ' Any nonzero byte counts as an active zone; relays always pass 0.
            mActiveZone = ActiveZone <> 0
            ' Called last because it reads every field set above.
            SetValue()

        End Sub

        Public ReadOnly Property ID() As Integer
            Get
                Return mDeviceID.DeviceID
            End Get

        End Property
        Public ReadOnly Property DeviceGroupName() As String
            Get
                Return mGroupName
            End Get

        End Property
        Public ReadOnly Property DeviceNumber() As Short
            Get
                Return mDeviceID.DeviceNumber
            End Get

        End Property
        Public ReadOnly Property Value() As String
            Get
                Return mValueForDisplay
            End Get

        End Property


        Public ReadOnly Property IsActive() As Boolean
            Get
                ' For PWM cards a device is active when its display text is the on label. For
                ' DC_Motor cards the display value must equal 1 numerically. Every other card kind
                ' reports inactive.
                If mCardKind = CARD_KIND.PWM Then
                    Return mValueForDisplay = mOnOff(1)
                ElseIf mCardKind = CARD_KIND.DC_Motor Then

                    Return mValueForDisplay = 1
                Else
                    Return False
                End If
            End Get

        End Property
        Private Sub SetValue()
            ' The raw value is the default display text, and -999 the default disconnect marker,
            ' for any group the Select does not list.
            mValueForDisplay = mValue
            mNotConnectedValue = -999
            Select Case mGroupName
                Case "Temperature", "CircuitBreaker"
                    mNotConnectedValue = 10000
                    ' Temperature and CircuitBreaker values pass through the "Temperature"
                    ' converter and are wrapped in parentheses for an inactive zone; a converted
                    ' "21.5" becomes "(21.5)".
                    mValueForDisplay = mValueConvertor("Temperature")(mValue)

                    If Not mActiveZone Then
                        mValueForDisplay = "(" & mValueForDisplay & ")"
                    End If

                Case "CO2"
                    mNotConnectedValue = -1
                    mValueForDisplay = mValue
                Case "HumidityIn", "HumidityOut", "EggRoomHum"
                    mNotConnectedValue = 255
                    mValueForDisplay = mValue
                Case "Silo"
                    mNotConnectedValue = 255
                    ' Val parses the converted weight and "{0:0}" rounds it to a whole number, so
                    ' 1234.6 is shown as "1235".
                    mValueForDisplay = String.Format("{0:0}", Val(mValueConvertor("Weight")(mValue)))
                Case "Scale"
                    mNotConnectedValue = 255
                    mValueForDisplay = mValueConvertor("Weight")(mValue)

            End Select


            ' The marker is compared against the raw value, after any conversion, so a
            ' disconnected device always shows dashes; for example a raw Temperature of 10000
            ' gives "- - -".
            If mValue = mNotConnectedValue Then
                mValueForDisplay = NOT_CONNECTED
            End If

            ' Only connected PWM devices reach this step. Opening groups keep their raw number,
            ' and other groups index mOnOff by value: 0 gives the off text and 1 the on text.
            If mCardKind = DalnoMex.CARD_KIND.PWM And mValueForDisplay <> NOT_CONNECTED Then
                Try
                    Select Case mGroupName
                        Case "TunnelOpen", "InletOpen", "AtticOpen", "ZoneInletOpen", "CurtainOpen"
                            mValueForDisplay = mValue
                        Case Else
                            mValueForDisplay = mOnOff(mValue)
                    End Select
                Catch
                    ' A value outside 0 to 1 makes the mOnOff index throw, and the raw value is
                    ' shown instead; for example 50 is shown as "50".
                    mValueForDisplay = mValue
                End Try

            End If

        End Sub
    End Class
#End Region

#Region "DashBoard_Struct"

    ''' <summary>
    ''' Groups the decoded status, the device list with its last-good copy, and the chart data for a
    ''' single table.
    ''' </summary>
    Public Class DashBoard_Struct
        ''' <summary>
        ''' Declared As Object, so every member access on it is late-bound and resolved by name at
        ''' run time, which needs Option Strict Off; a mistyped member name fails only when that
        ''' line runs.
        ''' </summary>
        Public m_objDashBoardStatusAndInfoData As Object
        Public m_listObjDevicesValues As New List(Of DashBoard.cDeviceValue)
        ''' <summary>
        ''' The last-good copy of the device list that ReadDeviceData restores when a read fails.
        ''' </summary>
        Public m_listObjDevicesValuesHelper As New List(Of DashBoard.cDeviceValue)
        Public m_obj_Irrigation_Charts_Data As Irrigation_Charts_Data
        Sub New(ByVal Ver As TableVersion)
            m_obj_Irrigation_Charts_Data = New Irrigation_Charts_Data
            m_objDashBoardStatusAndInfoData = New DashBoard.DashBoardStatusAndInfoData
        End Sub

    End Class
#End Region

#Region "Structures"

    ''' <summary>
    ''' One relay record as laid out in conv_buf; ReadRelaysPart decodes DeviceID and then Status.
    ''' </summary>
    Protected Structure ControllerDevicesStatus
        Public DeviceID As Int32
        Public Status As Int16
    End Structure
    ''' <summary>
    ''' One sensor record as laid out in conv_buf, decoded by ReadSensorsPart in field order.
    ''' </summary>
    Protected Structure ControllerSensorsStatus
        Public SensorID As Int32
        Public Value As Int16
        Public IsActiveZone As Byte
    End Structure

    Public Structure GraphData
        Public AvgData As List(Of Single)
        Public TargetData As List(Of Single)
    End Structure

#End Region

End Class
