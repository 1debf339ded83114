' Parses the controller's dashboard block (command 261) from conv_buf into one status-and-info
' object, a list of per-device display values and a silo inventory, and exposes them as read-only,
' mostly string, properties. ReadMainScreen fills conv_buf, from the table's file when offline and
' otherwise through the message assembly. CopyData then walks the buffer from offset 1 in a fixed
' order (status fields, relays, sensors, silos), and all steps share one ByRef index. The status
' fields are gated by table version, and the device layouts by memory version and the device-group
' maps. A signature byte read with the status gates the rest: while it differs from the stored
' reference, CopyData stops after the status fields, and only SignaturesHasChanged adopts the new
' value. A failed device parse restores the last good device list from a helper copy.
Imports DalnoMex
Imports SolnoLio

Public Class DashBoard
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Raw vent-mode codes found in m_intVentMode. Vent_Mode maps 2 to eFanMode.eTemp and 4 to
    ''' eFanMode.eMax, and any other code to eFanMode.eMin.
    ''' </summary>
    Private Const NATURAL_MODE As Short = 2
    Private Const TUNNEL_MODE As Short = 4
    Protected Const NET_ALARM_SIZE As Byte = 12
    Private Const SIGNATURE_DATA_SIZE As Byte = 12
    Private Const TOTAL_EMERGENCY_CARD As Byte = 2
    ''' <summary>
    ''' Values of m_intCycle: 1 is off and 2 is on. IsCycleOn, Cycle and CycleStatus compare against
    ''' the literals 1 and 2 rather than these constants, so editing the constants alone leaves
    ''' those properties unchanged.
    ''' </summary>
    Friend Const CYCLE_STATUS_OFF As Byte = &H1
    Friend Const CYCLE_STATUS_ON As Byte = &H2
    Public CurrentLanguage As Lang
    Private Const WEIGHT_HISTORY_ARRAY_SIZE As Short = 10
    Private Const TEMPERATURE_HISTORY_ARRAY_SIZE As Short = 24
    ''' <summary>
    ''' Shared by reference with every cDeviceValue built here. SetValue looks up the keys
    ''' "Temperature" and "Weight", so both must stay registered. If one is missing, the dictionary
    ''' indexer throws KeyNotFoundException inside the read, which triggers the helper-list fallback
    ''' in ReadDeviceData.
    ''' </summary>
    Friend m_objValueConverterFunc As New Dictionary(Of String, Func(Of Object, Object))
    Private m_arrayByteBufferForBlock() As Byte
    ''' <summary>
    ''' Set by ReadSensorsPart to the number of input devices whose card is not the analog
    ''' multi-resolution kind. That number is the record count for the sensor part of the block.
    ''' </summary>
    Protected Count_Without_Scale_Card As Short
    Private _m_arraySngTotalFeedInventory As Short
    ''' <summary>
    ''' Last signature byte adopted from the controller, with 0 meaning none yet. CopyData seeds it
    ''' from the first read, SignaturesHasChanged replaces it when the controller sends a new one,
    ''' and RNBLSignature exposes it.
    ''' </summary>
    Protected m_intSignatureReference As Integer = 0
    ''' <summary>
    ''' Reference for AlarmFlagHasChange. Because it starts at 0, the first nonzero alarm byte read
    ''' counts as a change.
    ''' </summary>
    Private m_intAlarmReference As Integer = 0
    ''' <summary>
    ''' Set by the device readers when a record fails to parse. ReadDeviceData's Finally uses it to
    ''' choose between refreshing and restoring the helper list, and CopyData clears it and skips
    ''' the silo part.
    ''' </summary>
    Protected m_exReadError As Exception = Nothing
    ''' <summary>
    ''' Language keys indexed by the rain byte in IsRain: 0 selects the first and 1 the second. Any
    ''' other byte value makes the list indexer throw.
    ''' </summary>
    Private m_ListStrIsRain As New List(Of String)({"PP_NO", "PP_IsRain"})

    ''' <summary>
    ''' One relay record as read by ReadRelaysPart: an Integer ID followed by a Short status, read
    ''' in that order.
    ''' </summary>
    Protected Structure ControllerDevicesStatus
        Dim DeviceID As Integer
        Dim Status As Short
    End Structure
    ''' <summary>
    ''' One sensor record: ID, Short value and zone byte. ReadSensorsPartLayers reads all three
    ''' fields. ReadSensorsPart uses only SensorID and IsActiveZone, because the width of the value
    ''' there depends on the device group.
    ''' </summary>
    Protected Structure ControllerSensorsStatus
        Dim SensorID As Integer
        Dim Value As Short
        Dim IsActiveZone As Byte
    End Structure
    ''' <summary>
    ''' One silo record as read by ReadSiloPart: ID, current value and maximum, all Integer. Each is
    ''' stored in m_IntSiloInventory under a one-based key.
    ''' </summary>
    Public Structure ControllerSiloStatus
        Dim SiloID As Integer
        Dim Value As Integer
        Dim MaxValue As Integer
    End Structure

    Public Sub New()
        ' Command ID that ReadMainScreen sends with the read request. The two converters
        ' registered next are the ones cDeviceValue.SetValue looks up by name.
        m_intTableCommandID = 261
        m_objValueConverterFunc.Add("Temperature", AddressOf TempToView_Int)
        m_objValueConverterFunc.Add("Weight", AddressOf WeightToView)
        ' The status object is created once, here. Each CopyData then overwrites its fields and
        ' clears and refills its lists in place rather than replacing it, so references handed out
        ' earlier stay live.
        m_structDashBoard = New DashBoard_Struct(m_enumTableVersion)
    End Sub

    ''' <summary>
    ''' Flat holder for every field of the status section of the block. Several m_int names are
    ''' declared Single or Byte. Each read in ReadStatusAndInfoData is typed by the field it fills,
    ''' so check the declaration before changing a field or a read.
    ''' </summary>
    Public Class DashBoardStatusAndInfoData
        Public m_intDailyFeed As Single
        Public m_intDailyWater As Single
        Public m_intAverageWeight As Single
        Public m_intPressure As Short
        Public m_intTargetPressure As Short
        Public m_intFlock As Short
        Public m_intDay As Short
        Public m_intTime As Short
        Public m_intCycleTime As Short
        Public m_intNumberOfWeights As Short
        Public m_intTemperatureOffset As Short
        Public m_intTargetTemperature As Short
        Public m_intAverageTemperature As Short
        Public m_intHouseTemperature As Short
        Public m_intTunnelTemperature As Short
        Public m_intOutsideTemperature As Short
        Public m_listIntEmergencyTemperature1 As Short
        Public m_listIntEmergencyTemperature2 As Short
        Public m_intWindChillTemperature As Short
        Public m_intAtticTemperature As Short
        Public m_intStatus As Byte
        Public m_intBroodinZone As Byte
        Public m_intVentMode As Byte
        Public m_intVentStagePrecition As Byte
        Public m_intCycle As Byte
        Public m_intHumidityAverage As Byte
        Public m_boolSignatureHasChanged As Byte
        Public m_intWindSpeed As Single
        Public m_intWindDir As Short
        Public m_IsRaining As Byte
        Public m_intWodPressure As Integer
        Public m_intAlarmFlag As Byte
        Public m_intCurrentLevelCFM As Single
        Public m_intFeedConsumption As UInt32
        Public m_intFeedConsumptionRate As Integer
        Public m_intCurrentBirdsCountInHouse As Integer
        Public m_intBirdsLivability As Short
        Public m_intCFMPercentage As Integer
        Public m_listLast10DaysAvgWeight As List(Of Single) = New List(Of Single)
        Public m_listLast10DaysTargetWeight As List(Of Single) = New List(Of Single)
        Public m_listLast24HrsAvgTemperature As List(Of Single) = New List(Of Single)
        Public m_listLast24HrsTargetTemperature As List(Of Single) = New List(Of Single)
        Public m_boolIsControllerLocked As Boolean
        Public m_intCurrentUser As Byte
        Public m_intSwitchChangeFlag As Byte
        Public m_intTempReminderFlag As Byte
        Public m_boolIsSiren As Boolean = False
        Public m_intEggRoomTemperature As Short
        Public m_intWorkRoomTemperature As Short
        Public m_intFeedAreaTemperature As Short
        Public m_intWaterTemperature As Short
        Public m_MinStage As Byte
        Public m_MaxStage As Byte
        Public m_HumEggRoom As Byte
        Public m_IsFeeding As Boolean
        Public THI As Boolean
        Public m_boolTableWarning As Boolean
        Public m_FemalesAverageWeight As Single
        Public m_MalesAverageWeight As Single
        Public m_FemalesNoOfWeights As Short
        Public m_MalesNoOfWeights As Short
        Public m_WaterFeedRate As UInt32
        Public m_totalDailyMaleMortality As Integer
        Public m_totalDailyFemaleMortality As Integer
        Public m_totalDailyMaleCult As Integer
        Public m_totalDailyFemaleCult As Integer
        Public m_totalDailyMaleMoved As Integer
        Public m_totalDailyFemaleMoved As Integer
        Public m_separateMaleFemale As Byte
        ''' <summary>
        ''' Size of the status section for a table version: the full object size minus the fields
        ''' that version does not send, the same fields ReadStatusAndInfoData skips. With Len of
        ''' Single 4, Short 2, Byte 1 and Integer 4, V1 drops wind speed, direction, rain and WOD
        ''' pressure (4+2+1+4 = 11 bytes). V2 to V5 and V1_BigMemory drop only WOD pressure, 4
        ''' bytes, and other versions subtract nothing.
        ''' </summary>
        Public Function GetSize(ByVal TableVersion As TableVersion) As Integer
            Dim Size As Integer = Utilities.sizeof(Me)
            Select Case TableVersion
                Case TableVersion.ticky_V1
                    Size -= (Len(m_intWindSpeed) + Len(m_intWindDir) + Len(m_IsRaining) + Len(m_intWodPressure))
                Case TableVersion.ticky_V2, TableVersion.ticky_V3, TableVersion.ticky_V4, TableVersion.ticky_V5, TableVersion.ticky_V1_BigMemory
                    Size -= Len(m_intWodPressure)
            End Select
            Return Size
        End Function
    End Class

    ''' <summary>
    ''' One device reading prepared for display. It keeps the raw value and computes the display
    ''' string once, in the constructor, from the group name and card kind. Later changes to the
    ''' converters do not affect objects already built.
    ''' </summary>
    Public Class cDeviceValue
        ''' <summary>
        ''' Shown instead of the value when the raw value equals the group's not-connected sentinel.
        ''' The relay branches in SetValue test for this exact string so they leave it untouched.
        ''' </summary>
        Private Const NOT_CONNECTED = "- - -"
        Private mDeviceID As DeviceID
        Private mGroupName As String
        Private mGroupNameForDisplay As String
        Private mValue As Object
        Private mValueForDisplay As String
        Private mActiveZone As Boolean
        Private mCardKind As CARD_KIND
        Private mNotConnectedValue As Integer
        Private mOnOff As New List(Of String)
        Private mDevider As Short
        Private mValueConvertor As Dictionary(Of String, Func(Of Object, Object))

        ''' <summary>
        ''' ActiveZone arrives as a Byte and is stored as Boolean, so any nonzero zone byte counts
        ''' as active. The on/off strings are stored off first and on second, so a status of 0 or 1
        ''' indexes them directly.
        ''' </summary>
        Public Sub New(ByVal GroupName As String, ByVal GroupNameForDisplay As String, ByVal ID As Integer, ByVal Value As Object, ByVal ActiveZone As Byte,
                       ByVal CardKind As CARD_KIND, ByVal OnString As String, ByVal offString As String, ByVal ValueConverterFunc As Dictionary(Of String, Func(Of Object, Object)))
            mDeviceID.DeviceID = ID
            mValue = Value
            mCardKind = CardKind
            mValueConvertor = ValueConverterFunc
            mOnOff.AddRange({offString, OnString})
            Me.mGroupName = GroupName
            Me.mGroupNameForDisplay = GroupNameForDisplay
            mActiveZone = ActiveZone
            Me.SetValue()
        End Sub
        Public ReadOnly Property ID As Integer
            Get
                Return Me.mDeviceID.DeviceID
            End Get
        End Property
        Public ReadOnly Property DeviceGroupName As String
            Get
                Return mGroupName
            End Get
        End Property
        ''' <summary>
        ''' Taken from the DeviceID value set in the constructor. DeviceValue matches it against the
        ''' caller's number minus one, while IsGroupDevicActive matches it as given.
        ''' </summary>
        Public ReadOnly Property DeviceNumber As Short
            Get
                Return mDeviceID.DeviceNumber
            End Get
        End Property
        ''' <summary>
        ''' The display string computed by SetValue, not the raw reading.
        ''' </summary>
        Public ReadOnly Property Value As String
            Get
                Return mValueForDisplay
            End Get
        End Property
        ''' <summary>
        ''' Only the two relay output card kinds can be active, and active means SetValue mapped the
        ''' value to the on string. Groups that SetValue leaves as a raw number, such as InletOpen,
        ''' therefore read as inactive.
        ''' </summary>
        Public ReadOnly Property IsActive As Boolean
            Get
                If mCardKind = CARD_KIND.RELAY_16_DIGITAL_OUT Then
                    Return mValueForDisplay = mOnOff(1)
                ElseIf mCardKind = CARD_KIND.RELAY_4_DRY_CONTACT_OUT Then
                    Return mValueForDisplay = mOnOff(1)
                Else
                    Return False
                End If
            End Get
        End Property
        ''' <summary>
        ''' Order matters here. First comes a group-specific display and sentinel, then the
        ''' not-connected check against the raw value, then the on/off mapping, which runs for relay
        ''' cards only and only if the display is not already NOT_CONNECTED. Example: a Temperature
        ''' value of 10000 (&amp;H2710) becomes NOT_CONNECTED and both relay branches are skipped. A
        ''' relay status of 1 in group TunnelFan becomes the on string.
        ''' </summary>
        Private Sub SetValue()
            mValueForDisplay = mValue.ToString
            ' Default sentinel for groups not listed below.
            mNotConnectedValue = -999
            Select Case mGroupName
                Case "Temperature", "CircuitBreaker"
                    mNotConnectedValue = &H2710
                    ' A zone whose active byte was 0 is shown in parentheses: a converted value X
                    ' is displayed as (X).
                    mValueForDisplay = mValueConvertor("Temperature")(mValue)
                    If mActiveZone = 0 Then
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
                    ' Val turns the converter's result into a Double so that {0:0} prints it with
                    ' no decimals.
                    mValueForDisplay = String.Format("{0:0}", Val(mValueConvertor("Weight")(mValue)))
                Case "Scale"
                    mNotConnectedValue = 255
                    mValueForDisplay = mValueConvertor("Weight")(mValue)
            End Select
            ' Late-bound comparison of the raw Object with the sentinel. It runs after the
            ' converter, so it tests the raw reading, not the display string.
            If mValue = mNotConnectedValue Then
                mValueForDisplay = NOT_CONNECTED
            End If
            ' Relay cards: position groups show the raw value, and every other group indexes
            ' mOnOff by the value, so 0 gives the off string and 1 the on string. A value outside
            ' 0 and 1 makes the index throw, and the Catch then falls back to the raw value.
            If mCardKind = CARD_KIND.RELAY_16_DIGITAL_OUT And mValueForDisplay <> NOT_CONNECTED Then
                Try
                    Select Case mGroupName
                        Case "TunnelOpen", "InletOpen", "AtticOpen", "ZoneInletOpen", "CurtainOpen"
                            mValueForDisplay = mValue
                        Case Else
                            mValueForDisplay = mOnOff(mValue)
                    End Select
                Catch ex As Exception
                    mValueForDisplay = mValue
                End Try
            End If
            ' Same mapping for dry-contact relays. ReadRelaysPart squeezes fan statuses to 0 or 1
            ' beforehand so that they land on the on/off strings.
            If mCardKind = CARD_KIND.RELAY_4_DRY_CONTACT_OUT And mValueForDisplay <> NOT_CONNECTED Then
                Try
                    Select Case mGroupName
                        Case "VariableHeat", "InletOpen"
                            mValueForDisplay = mValue
                        Case Else
                            mValueForDisplay = mOnOff(mValue)
                    End Select
                Catch ex As Exception
                    mValueForDisplay = mValue
                End Try
            End If
        End Sub
    End Class
    Public Enum eHouseMode
        FULL_HOUSE
        FIRST_BROOD
        SECOND_BROOD
        THIRD_BROOD
        EMPTY_HOUSE
    End Enum
    ''' <summary>
    ''' Marker that ReadStatusAndInfoData stores in both 24-hour temperature lists for hours whose
    ''' raw value is 100. Callers can compare list entries against it to recognise those hours.
    ''' </summary>
    Public ReadOnly Property IgnoredValue As Integer
        Get
            Return -9999
        End Get
    End Property
    ''' <summary>
    ''' Container for one parse: the status object, the current device list, a helper copy of the
    ''' last good device list, and the silo inventory keyed by one-based silo number.
    ''' </summary>
    Public Class DashBoard_Struct
        ''' <summary>
        ''' Declared as Object, so every property below reaches its fields by late binding. Field
        ''' names are therefore checked only at run time, when the member is looked up.
        ''' </summary>
        Public m_objDashBoardStatusAndInfoData As Object
        Public m_listObjDevicesValues As New List(Of cDeviceValue)
        ''' <summary>
        ''' Snapshot used by ReadDeviceData. It is refreshed after a clean read and copied back into
        ''' the device list after a failed one.
        ''' </summary>
        Public m_listObjDevicesValuesHelper As New List(Of cDeviceValue)
        Public m_IntSiloInventory As New Dictionary(Of Short, ControllerSiloStatus)
        Public Sub New(ByVal Ver As TableVersion)
            m_objDashBoardStatusAndInfoData = New DashBoardStatusAndInfoData()
        End Sub
    End Class
    Public m_structDashBoard As DashBoard_Struct
    ''' <summary>
    ''' Sum of Value over all parsed silos, and 0 when none were read. Silos that failed to parse
    ''' are absent from the dictionary and add nothing.
    ''' </summary>
    Public ReadOnly Property Silo_Current_Total As Integer
        Get
            Dim tempSiloVal As Integer = 0
            For Each item As KeyValuePair(Of Short, ControllerSiloStatus) In m_structDashBoard.m_IntSiloInventory
                tempSiloVal = tempSiloVal + item.Value.Value
            Next
            Return tempSiloVal
        End Get
    End Property
    ''' <summary>
    ''' Direct dictionary lookup, which throws KeyNotFoundException when silo 1 was not parsed,
    ''' whereas SiloValue returns "0" in that case. The same holds for silos 2 to 4 below.
    ''' </summary>
    Public ReadOnly Property Silo_Current_1 As Integer
        Get
            Return m_structDashBoard.m_IntSiloInventory(1).Value
        End Get
    End Property
    Public ReadOnly Property Silo_Current_2 As Integer
        Get
            Return m_structDashBoard.m_IntSiloInventory(2).Value
        End Get
    End Property
    Public ReadOnly Property Silo_Current_3 As Integer
        Get
            Return m_structDashBoard.m_IntSiloInventory(3).Value
        End Get
    End Property
    Public ReadOnly Property Silo_Current_4 As Integer
        Get
            Return m_structDashBoard.m_IntSiloInventory(4).Value
        End Get
    End Property
    ''' <summary>
    ''' The properties from here on read the status object through late binding and convert the
    ''' field to their declared return type.
    ''' </summary>
    Public ReadOnly Property FeedConsumption As UInt32
        Get
            Return CUInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intFeedConsumption)
        End Get
    End Property
    Public ReadOnly Property CurrentLevelCFM As Single
        Get
            Return CapacityToView(CSng(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCurrentLevelCFM))
        End Get
    End Property
    Public ReadOnly Property CFMPercentage As Integer
        Get
            Return CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCFMPercentage)
        End Get
    End Property
    Public ReadOnly Property CurrentBirdsCountInHouse As Integer
        Get
            Return CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCurrentBirdsCountInHouse)
        End Get
    End Property
    Public ReadOnly Property BirdsLivability As Short
        Get
            Return CShort(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intBirdsLivability)
        End Get
    End Property
    Public ReadOnly Property FeedConsumptionRate As Integer
        Get
            Return CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intFeedConsumptionRate)
        End Get
    End Property
    ''' <summary>
    ''' Returns the list instance held in the status object, not a copy. ReadStatusAndInfoData
    ''' clears and refills it in place on every read, so a caller holding the list sees the new
    ''' values.
    ''' </summary>
    Public ReadOnly Property Last10DaysAvgWeight As List(Of Single)
        Get
            Return DirectCast(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast10DaysAvgWeight, List(Of Single))
        End Get
    End Property
    Public ReadOnly Property Last10DaysTargetWeight As List(Of Single)
        Get
            Return DirectCast(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast10DaysTargetWeight, List(Of Single))
        End Get
    End Property
    ''' <summary>
    ''' Returns the 24-hour average temperature list. The next property returns the 24-hour target
    ''' temperature list.
    ''' </summary>
    Public ReadOnly Property Last24DaysAvgWeight As List(Of Single)
        Get
            Return DirectCast(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast24HrsAvgTemperature, List(Of Single))
        End Get
    End Property
    Public ReadOnly Property Last24DaysTargetWeight As List(Of Single)
        Get
            Return DirectCast(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast24HrsTargetTemperature, List(Of Single))
        End Get
    End Property
    Private tmpValue As Object
    ''' <summary>
    ''' GraphData holds references to the same lists and is set at the end of each
    ''' ReadStatusAndInfoData. Before the first read its list fields are Nothing.
    ''' </summary>
    Public ReadOnly Property TemeratureDataForLast24Hours As GraphData
        Get
            Return Me.m_objLast24HoursTemeratureData
        End Get
    End Property
    Public ReadOnly Property WeightDataForLast10Days As GraphData
        Get
            Return Me.m_objLast10DaysWeightData
        End Get
    End Property
    Public Structure GraphData
        Dim AvgData As List(Of Single)
        Dim TargetData As List(Of Single)
    End Structure
    Private m_objLast24HoursTemeratureData As GraphData
    Private m_objLast10DaysWeightData As GraphData
    Public ReadOnly Property Day As String
        Get
            Return CStr(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intDay)
        End Get
    End Property
    ''' <summary>
    ''' Bit 0 of the status byte; the nonzero result of the And is taken as True. Its siblings below
    ''' read bit 1 (humidity), bit 2 (cool pad flush), bit 3 (nipple flush), bit 5 (CO2) and bit 6
    ''' (ammonia), and bits 4 and 7 are not read. Example: status &amp;H45 (binary 0100 0101) has
    ''' bits 0, 2 and 6 set, so temperature curve, cool pad flush and ammonia read on.
    ''' </summary>
    Public ReadOnly Property TemperatureCurve As String
        Get
            Dim onOffState As ON_OFF = ON_OFF.OFF
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intStatus And &H1 Then
                onOffState = ON_OFF.ON
            End If
            Return Utilities.LANG_KEY_ON_OFF(onOffState)
        End Get
    End Property
    Public ReadOnly Property HumidityTreatment As String
        Get
            ' Shift then mask isolates a single bit. With status &H06, (6 >> 1) And 1 = 1, so the
            ' result is on.
            Dim onOffState As ON_OFF = CByte((m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intStatus >> 1) And 1)
            Return Utilities.LANG_KEY_ON_OFF(onOffState)
        End Get
    End Property
    Public ReadOnly Property CoolPadFlush As String
        Get
            Dim CoolPadFlushVal As Integer = CInt((m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intStatus >> 2) And 1)
            Return Utilities.LANG_KEY_ON_OFF(CoolPadFlushVal)
        End Get
    End Property
    Public ReadOnly Property AmmoniaTreatment As String
        Get
            Dim AmmoniaTreatmentStatus As Integer = CInt((m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intStatus >> 6) And 1)
            Return Utilities.LANG_KEY_ON_OFF(AmmoniaTreatmentStatus)
        End Get
    End Property
    Public ReadOnly Property NippleFlush As String
        Get
            Dim NippleFlushVal As Integer = CInt((m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intStatus >> 3) And 1)
            Return Utilities.LANG_KEY_ON_OFF(NippleFlushVal)
        End Get
    End Property
    Public ReadOnly Property CO2Treatment As String
        Get
            Dim CO2TreatmentVal As Integer = CInt((m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intStatus >> 5) And 1)
            Return Utilities.LANG_KEY_ON_OFF(CO2TreatmentVal)
        End Get
    End Property
    Public ReadOnly Property HouseBroodingStatus As Byte
        Get
            Return CByte(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intBroodinZone)
        End Get
    End Property
    ''' <summary>
    ''' Empty for V1, which sends no rain byte. For other versions the byte indexes m_ListStrIsRain.
    ''' </summary>
    Public ReadOnly Property IsRain As String
        Get
            Return If(Table_Version > TableVersion.ticky_V1, m_ListStrIsRain.Item(CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_IsRaining)), "")
        End Get
    End Property
    ''' <summary>
    ''' The raw direction number converted to a string, or empty for V1.
    ''' </summary>
    Public ReadOnly Property WindDir As String
        Get
            Return If(Table_Version > TableVersion.ticky_V1, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWindDir, "")
        End Get
    End Property
    ''' <summary>
    ''' Empty for V1. A raw speed of -1 shows as - - -. Any other value goes through WindSpeedView
    ''' and is printed with one decimal, so a converted 3.46 prints as 3.5.
    ''' </summary>
    Public ReadOnly Property WindSpeed As String
        Get
            Return If(Table_Version > TableVersion.ticky_V1, CStr(IIf(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWindSpeed = -1, "- - -", String.Format("{0:0.0}", WindSpeedView(CSng(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWindSpeed))))), "")
        End Get
    End Property
    ''' <summary>
    ''' Maps the raw vent-mode byte to a fan mode: 2 gives eTemp, 4 gives eMax and anything else
    ''' eMin. ReadStatusAndInfoData calls this at its end, after the mode byte has been parsed.
    ''' </summary>
    Public ReadOnly Property Vent_Mode As Integer
        Get
            Dim RetVal = Convert.ToInt32(eFanMode.eMin)
            Dim varVentMode As Object = m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intVentMode
            If varVentMode = NATURAL_MODE Then
                RetVal = Convert.ToInt32(eFanMode.eTemp)
            ElseIf varVentMode = TUNNEL_MODE Then
                RetVal = Convert.ToInt32(eFanMode.eMax)
            End If
            Return RetVal
        End Get
    End Property
    Public ReadOnly Property PrecisionLevel As Integer
        Get
            Return CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intVentStagePrecition)
        End Get
    End Property
    Public ReadOnly Property Set_Temperature As Single
        Get
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTargetTemperature, False)
        End Get
    End Property
    ''' <summary>
    ''' The offset arrives in hundredths, so raw 150 reaches DiffToView as 1.5.
    ''' </summary>
    Public ReadOnly Property OffsetTemperature As String
        Get
            Return DiffToView(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTemperatureOffset / 100)
        End Get
    End Property
    Public ReadOnly Property OutsideTemperature As String
        Get
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intOutsideTemperature, False)
        End Get
    End Property
    ''' <summary>
    ''' Default property, so dashboard(zeroPressure) reads it. Unlike Target_Pressure, it passes the
    ''' raw target without dividing by 100 and hands the zero offset and a final argument of 2 to
    ''' Pressure_Convert. Pressure unit U7 always gives - - -.
    ''' </summary>
    Default Public ReadOnly Property TargetPressureConverted(ZeroPressure As Single) As String
        Get
            If _PressureUnit = PressureUnits.U7 Then
                Return "- - -"
            End If
            Return Pressure_Convert(CSng(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTargetPressure), ZeroPressure, 2)
        End Get
    End Property
    ''' <summary>
    ''' True only for cycle code 2. Code 1 and any other value read as off.
    ''' </summary>
    Public ReadOnly Property IsCycleOn As Boolean
        Get
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycle = &H1 Then
                Return False
            End If
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycle = &H2 Then
                Return True
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Code 1 gives the off text with the cycle time appended, and code 2 the on text with the time
    ''' appended. Any other code gives the off text alone. Example: code 2 with cycle time 15
    ''' returns the on text followed by ": 15".
    ''' </summary>
    Public ReadOnly Property Cycle As String
        Get
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycle = &H1 Then
                Return Utilities.LANG_KEY_ON_OFF(0) & ": " & m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycleTime
            End If
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycle = &H2 Then
                Return Utilities.LANG_KEY_ON_OFF(1) & ": " & m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycleTime
            Else
                Return Utilities.LANG_KEY_ON_OFF(0)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same codes as Cycle, without the time.
    ''' </summary>
    Public ReadOnly Property CycleStatus As String
        Get
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycle = &H1 Then
                Return Utilities.LANG_KEY_ON_OFF(0)
            End If
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycle = &H2 Then
                Return Utilities.LANG_KEY_ON_OFF(1)
            Else
                Return Utilities.LANG_KEY_ON_OFF(0)
            End If
        End Get
    End Property
    Public ReadOnly Property CycleTime As String
        Get
            Return CStr(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycleTime)
        End Get
    End Property
    Public ReadOnly Property AvrageTemperature As String
        Get
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAverageTemperature, False)
        End Get
    End Property
    ''' <summary>
    ''' Looks up a device's display value by group and one-based number, so caller number 1 matches
    ''' a stored DeviceNumber of 0. Returns an empty string when the list is empty, the group is
    ''' absent, or no device in the group has that number.
    ''' </summary>
    Public ReadOnly Property DeviceValue(ByVal DeviceGroupName As String, Optional ByVal DeviceNumber As Short = 1) As String
        Get
            If m_structDashBoard.m_listObjDevicesValues.Count = 0 Then
                Return ""
            End If
            Dim TmpValue = m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(
                Function(x As cDeviceValue)
                    Return x.DeviceGroupName = DeviceGroupName
                End Function)
            If TmpValue Is Nothing Then
                Return ""
            End If
            TmpValue = m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(
                Function(x As cDeviceValue)
                    Return x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber - 1
                End Function)
            If TmpValue Is Nothing Then
                Return ""
            End If

            TmpValue = m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(
                Function(x As cDeviceValue)
                    Return x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber - 1
                End Function)


            Return TmpValue.Value
        End Get
    End Property
    ''' <summary>
    ''' Display weight for a silo by its one-based key. The result is "0" for an empty inventory, a
    ''' key above the highest, a missing key or a zero current value. Otherwise the value goes
    ''' through WeightToViewNoFormat and is printed as a whole number.
    ''' </summary>
    Public ReadOnly Property SiloValue(Optional ByVal DeviceNumber As Short = 1) As String
        Get
            If m_structDashBoard.m_IntSiloInventory.Count = 0 Then
                Return "0"
            End If
            ' Keys can have gaps when a silo did not parse, so this check on the highest key does
            ' not replace the ContainsKey test below.
            If m_structDashBoard.m_IntSiloInventory.Keys.Max() < DeviceNumber Then
                Return "0"
            End If
            If m_structDashBoard.m_IntSiloInventory.ContainsKey(DeviceNumber) = False Then
                Return "0"
            End If
            If m_structDashBoard.m_IntSiloInventory(DeviceNumber).Value = 0 Then
                Return "0"
            End If
            Return String.Format("{0:0}", WeightToViewNoFormat(m_structDashBoard.m_IntSiloInventory(DeviceNumber).Value))
        End Get
    End Property
    ''' <summary>
    ''' Uses the same guards as SiloValue, including the test on the current Value. A silo whose
    ''' current value is 0 therefore reports a maximum of "0", whatever its MaxValue.
    ''' </summary>
    Public ReadOnly Property SiloMaxValue(Optional ByVal DeviceNumber As Short = 1) As String
        Get
            If m_structDashBoard.m_IntSiloInventory.Count = 0 Then
                Return "0"
            End If
            If m_structDashBoard.m_IntSiloInventory.Keys.Max() < DeviceNumber Then
                Return "0"
            End If
            If m_structDashBoard.m_IntSiloInventory.ContainsKey(DeviceNumber) = False Then
                Return "0"
            End If
            If m_structDashBoard.m_IntSiloInventory(DeviceNumber).Value = 0 Then
                Return "0"
            End If
            Return String.Format("{0:0}", WeightToViewNoFormat(m_structDashBoard.m_IntSiloInventory(DeviceNumber).MaxValue))
        End Get
    End Property

    ''' <summary>
    ''' Counts the devices in the group whose IsActive is true. Returns "" when there are no devices
    ''' or the group is absent, and the off language key when none is active. Otherwise it returns
    ''' the count converted to a string, so 3 active fans give "3".
    ''' </summary>
    Public ReadOnly Property TotalGroupActiveDevices(ByVal DeviceGroupName As String) As String
        Get
            If m_structDashBoard.m_listObjDevicesValues.Count = 0 Then
                Return ""
            End If

            Dim TmpValue = m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(
                Function(x As cDeviceValue)
                    Return x.DeviceGroupName = DeviceGroupName
                End Function)
            If TmpValue Is Nothing Then
                Return ""
            End If

            Dim TempVal As Integer = m_structDashBoard.m_listObjDevicesValues.Where(
                Function(x As cDeviceValue)
                    Return x.DeviceGroupName = DeviceGroupName And x.IsActive
                End Function).ToList().Count
            If TempVal = 0 Then
                Return "LangKey_Off"
            Else
                Return TempVal
            End If
        End Get
    End Property
    ''' <summary>
    ''' Matches DeviceNumber as given, with no one-based shift. FirstOrDefault yields Nothing when
    ''' nothing matches, and reading IsActive then throws NullReferenceException, so callers must
    ''' name a device that exists.
    ''' </summary>
    Public ReadOnly Property IsGroupDevicActive(ByVal DeviceGroupName As String, ByVal DeviceNumber As Short) As Boolean
        Get
            Return m_structDashBoard.m_listObjDevicesValues.FirstOrDefault(
                                Function(x As cDeviceValue)
                                    Return x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber
                                End Function).IsActive
        End Get
    End Property
    Public ReadOnly Property TunnelTemperature As String
        Get
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTunnelTemperature, False)
        End Get
    End Property
    Public ReadOnly Property WindChildTemperature As String
        Get
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWindChillTemperature, False)
        End Get
    End Property
    ''' <summary>
    ''' Index 0 selects the first emergency sensor, and every other index selects the second.
    ''' </summary>
    Public ReadOnly Property EmergincyTemperature(ByVal SensorIndex As Integer) As String
        Get
            If SensorIndex = 0 Then
                Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listIntEmergencyTemperature1, False)
            Else
                Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listIntEmergencyTemperature2, False)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Daily water arrives in tenths, so raw 1234 becomes 123.4. It is then rounded to 0 digits and
    ''' Fix drops any remaining fraction.
    ''' </summary>
    Public ReadOnly Property DailyWater As String
        Get
            Return Fix(RoundNumber(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intDailyWater / 10, 0))
        End Get
    End Property

    Public ReadOnly Property Daily_WaterFeedRate As String
        Get
            Return Utilities.WaterFeedRateToView(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_WaterFeedRate)
        End Get
    End Property
    ''' <summary>
    ''' The mortality, cull and moved totals are only read for V9 and later. On older versions they
    ''' keep their default of 0.
    ''' </summary>
    Public ReadOnly Property TotalDailyMaleMortality As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyMaleMortality
        End Get
    End Property
    Public ReadOnly Property TotalDailyFemaleMortality As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyFemaleMortality
        End Get
    End Property
    Public ReadOnly Property TotalDailyMaleCult As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyMaleCult
        End Get
    End Property
    Public ReadOnly Property TotalDailyFemaleCult As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyFemaleCult
        End Get
    End Property
    Public ReadOnly Property TotalDailyMaleMoved As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyMaleMoved
        End Get
    End Property
    Public ReadOnly Property TotalDailyFemaleMoved As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyFemaleMoved
        End Get
    End Property

    ''' <summary>
    ''' Daily feed arrives in tenths and goes through WeightToViewNoFormat before rounding. For
    ''' example, raw 5000 is passed to the weight conversion as 500.
    ''' </summary>
    Public ReadOnly Property DailyFeed As String
        Get
            Return Fix(RoundNumber(WeightToViewNoFormat(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intDailyFeed / 10), 0))
        End Get
    End Property
    ''' <summary>
    ''' Average weight arrives in thousandths, so raw 2150 is passed to WeightToViewNoFormat as
    ''' 2.15. The male and female averages below are scaled the same way.
    ''' </summary>
    Public ReadOnly Property AvrageWeight As String
        Get
            Return WeightToViewNoFormat(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAverageWeight / 1000)
        End Get
    End Property
    Public ReadOnly Property NumberOfWeights As String
        Get
            Return m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intNumberOfWeights
        End Get
    End Property
    ''' <summary>
    ''' Full date and time from the same raw value that feeds TimeStatusBar, which keeps only the
    ''' time.
    ''' </summary>
    Public ReadOnly Property Time As String
        Get
            Return Utilities.FromDosTimeFormatToTime(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTime, Date_Part.DateAndTime)
        End Get
    End Property
    Public ReadOnly Property TimeStatusBar As String
        Get
            Return Me.m_strTimeStatusBar
        End Get
    End Property
    ''' <summary>
    ''' The part before the first colon of the status-bar time, or the whole string if it has no
    ''' colon. Like Minute, this needs a completed read, because m_strTimeStatusBar is Nothing until
    ''' then.
    ''' </summary>
    Public ReadOnly Property Hour As String
        Get
            Return Me.m_strTimeStatusBar.Split(CType(":", Char))(0)
        End Get
    End Property
    ''' <summary>
    ''' Returns the second part only when the time splits into exactly two parts. For example,
    ''' "14:05" gives "05", while "14:05:30" gives "".
    ''' </summary>
    Public ReadOnly Property Minute As String
        Get
            If Me.m_strTimeStatusBar.Split(CType(":", Char)).Length = 2 Then
                Return Me.m_strTimeStatusBar.Split(CType(":", Char))(1)
            End If
            Return ""
        End Get
    End Property
    Public ReadOnly Property SetTemp As String
        Get
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTargetTemperature, False)
        End Get
    End Property
    Public ReadOnly Property Flock As Integer
        Get
            Dim num As Integer = CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intFlock)
            Return num
        End Get
    End Property
    Public ReadOnly Property TableVersion As TableVersion
        Get
            Return CType(Me.Table_Version, TableVersion)
        End Get
    End Property
    Public ReadOnly Property AtticTemperature As String
        Get
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAtticTemperature, False)
        End Get
    End Property
    ''' <summary>
    ''' A failed pressure card takes priority over the unit check. The raw pressure is in
    ''' hundredths, so 125 reaches PressureToView as 1.25.
    ''' </summary>
    Public ReadOnly Property StaticPressure(ByVal PressureCardFailed As Boolean, ByVal ZeroPressure As Single, ByVal FailString As String) As String
        Get
            If PressureCardFailed = True Then
                Return FailString
            End If
            If _PressureUnit = PressureUnits.U7 Then
                Return "- - -"
            End If
            Return PressureToView(CSng(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intPressure / 100))
        End Get
    End Property
    Public ReadOnly Property TargetPressureAsString As String
        Get
            If _PressureUnit = PressureUnits.U7 Then
                Return "- - -"
            End If
            Return Target_Pressure
        End Get
    End Property
    ''' <summary>
    ''' Has no declared type, so it returns Object. TargetPressureAsString relies on implicit
    ''' conversion of that Object to String.
    ''' </summary>
    Public ReadOnly Property Target_Pressure
        Get
            Return PressureToView(CSng(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTargetPressure / 100))
        End Get
    End Property
    ''' <summary>
    ''' WOD pressure is passed without the division by 100 applied to static and target pressure. It
    ''' is read only for versions outside V1 to V5 and V1_BigMemory, so it stays 0 for those.
    ''' </summary>
    Public ReadOnly Property Wod_Pressure
        Get
            Return PressureToView(CSng(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWodPressure))
        End Get
    End Property
    ''' <summary>
    ''' 255 is the no-reading value for this humidity byte and is shown as - - -. The egg-room
    ''' humidity below and the humidity groups in cDeviceValue use the same sentinel.
    ''' </summary>
    Public ReadOnly Property Humidity_avg As String
        Get
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intHumidityAverage = Byte.MaxValue Then
                Return "- - -"
            End If
            Return String.Format("{0:0}", m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intHumidityAverage)
        End Get
    End Property
    Public ReadOnly Property HumidityEggRoom As String
        Get
            If m_structDashBoard.m_objDashBoardStatusAndInfoData.m_HumEggRoom = Byte.MaxValue Then
                Return "- - -"
            End If
            Return String.Format("{0:0}", m_structDashBoard.m_objDashBoardStatusAndInfoData.m_HumEggRoom)
        End Get
    End Property
    ''' <summary>
    ''' Dividing by 100 and comparing with &amp;H64 (100) means only raw 10000 shows as - - -, the
    ''' same value cDeviceValue uses as the temperature not-connected sentinel. Any other raw value
    ''' goes to TempToView_Int. The three room temperatures below follow the same rule.
    ''' </summary>
    Public ReadOnly Property TemperatureEggRoom As String
        Get
            If (m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intEggRoomTemperature / 100) = &H64 Then
                Return "- - -"
            End If
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intEggRoomTemperature, False)
        End Get
    End Property
    Public ReadOnly Property TemperatureWorkRoom As String
        Get
            If (m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWorkRoomTemperature / 100) = &H64 Then
                Return "- - -"
            End If
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWorkRoomTemperature, False)
        End Get
    End Property
    Public ReadOnly Property TemperatureFeedArea As String
        Get
            If (m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intFeedAreaTemperature / 100) = &H64 Then
                Return "- - -"
            End If
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intFeedAreaTemperature, False)
        End Get
    End Property
    Public ReadOnly Property TemperatureWater As String
        Get
            If (m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWaterTemperature / 100) = &H64 Then
                Return "- - -"
            End If
            Return TempToView_Int(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWaterTemperature, False)
        End Get
    End Property


    ''' <summary>
    ''' The stored signature reference as a byte. In this class the reference is only ever set from
    ''' the signature byte, so it fits.
    ''' </summary>
    Public ReadOnly Property RNBLSignature As Byte
        Get
            Return CType(Me.m_intSignatureReference, Byte)
        End Get
    End Property
    ''' <summary>
    ''' The signature byte from the latest read, whether or not it has been adopted yet.
    ''' </summary>
    Public ReadOnly Property ControllerReadSignature As Byte
        Get
            Return CByte(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolSignatureHasChanged)
        End Get
    End Property


    ''' <summary>
    ''' Reading this has a side effect. When the latest signature differs from the reference, it
    ''' adopts the new value and returns True once, and later reads return False until another value
    ''' arrives. Until it runs, CopyData keeps stopping before the device and silo parts. Example:
    ''' with reference 3 and a controller value of 4, it returns True now and False on the next
    ''' read.
    ''' </summary>
    Public ReadOnly Property SignaturesHasChanged As Boolean
        Get
            If Me.m_intSignatureReference <> CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolSignatureHasChanged) Then
                Me.m_intSignatureReference = CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolSignatureHasChanged)
                Return True
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Not filled from the buffer, so it holds whatever the setter last stored, starting at False.
    ''' </summary>
    Public Property IsSiren As Boolean
        Get
            Return CBool(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolIsSiren)
        End Get
        Set(ByVal value As Boolean)
            m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolIsSiren = value
        End Set
    End Property
    Public ReadOnly Property IsFeeding As Boolean
        Get
            Return CBool(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_IsFeeding)
        End Get
    End Property
    ''' <summary>
    ''' Same adopt-on-read pattern as SignaturesHasChanged, applied to the alarm byte. Every read
    ''' that sees a new value returns True once.
    ''' </summary>
    Public ReadOnly Property AlarmFlagHasChange As Boolean
        Get
            If CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAlarmFlag) <> m_intAlarmReference Then
                m_intAlarmReference = CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAlarmFlag)
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property AlarmFlag As Boolean
        Get
            Return CBool(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAlarmFlag)
        End Get
    End Property
    Public ReadOnly Property SwitchChangeFlag As Integer
        Get
            Return CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intSwitchChangeFlag)
        End Get
    End Property
    Public ReadOnly Property IsControllerLocked As Boolean
        Get
            Return CBool(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolIsControllerLocked)
        End Get
    End Property
    Public ReadOnly Property CurrentUser As Byte
        Get
            Return CByte(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCurrentUser)
        End Get
    End Property
    Public ReadOnly Property TableWarningFlag As Boolean
        Get
            Return CBool(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolTableWarning)
        End Get
    End Property
    Public ReadOnly Property TempReminderFlag As Integer
        Get
            Return CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTempReminderFlag)
        End Get
    End Property
    Public ReadOnly Property MinVentLevel As Integer
        Get
            Return CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_MinStage)
        End Get
    End Property
    Public ReadOnly Property MaxVentLevel As Integer
        Get
            Return CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_MaxStage)
        End Get
    End Property
    Public ReadOnly Property FemalesAverageWeight As String
        Get
            Return WeightToViewNoFormat(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_FemalesAverageWeight / 1000)
        End Get
    End Property
    Public ReadOnly Property MalesAverageWeight As String
        Get
            Return WeightToViewNoFormat(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_MalesAverageWeight / 1000)
        End Get
    End Property
    Public ReadOnly Property IsTHI As Boolean
        Get
            Return CBool(m_structDashBoard.m_objDashBoardStatusAndInfoData.THI)
        End Get
    End Property
    Public Overloads Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    ''' <summary>
    ''' Reads the dashboard block into conv_buf through the message assembly (offline, from the
    ''' table's file). Returns 0, the protocol's no-error code, or the error the assembly reports.
    ''' </summary>
    Public Function ReadMainScreen(ByVal Primary As Byte, Optional ByVal ReloadProtocolConfig As Boolean = False) As Integer
        ' Offline, ReadData's Boolean result maps to 0 for success and -1 for failure.
        If WorksOffline Then Return If(ReadData(Primary), 0, -1)
        ' ReDim with upper bound m_intTotalTableDataSize gives size+1 bytes, which leaves room for
        ' parsing to start at offset 1. A buffer of exactly size bytes is therefore grown too, and
        ' Preserve keeps the bytes already there.
        If conv_buf Is Nothing OrElse conv_buf.Length <= m_intTotalTableDataSize Then ReDim Preserve conv_buf(m_intTotalTableDataSize)
        ' ReadMessage returning True means success, and 0 is returned. Otherwise the assembly's
        ' protocol error code is returned.
        If m_objCommunicationMessageAssembly.ReadMessage(conv_buf, Primary, m_intTableCommandID, CUShort(m_intTotalTableDataSize), 0US, CByte(m_enumTableVersion), 0, False, ReloadProtocolConfig) Then Return 0
        Return CInt(m_objCommunicationMessageAssembly.GetProtocolError())
    End Function
    ''' <summary>
    ''' The direction argument is not used, and parsing always runs controller to application. The
    ''' parts run in buffer order and share index, so each later part starts where the previous one
    ''' left it.
    ''' </summary>
    Public Overloads Overrides Sub CopyData(data_direction As DataDirection)
        ' Parsing starts at offset 1 of conv_buf.
        Dim index As Integer = 1
        Me.ReadStatusAndInfoData(index, Me.m_enumTableVersion)
        Utilities.WriteLoggerFile("DashBoard", "CopyData", Me.m_intControllerID, 0, "after ReadStatusAndInfoData", 0, True, False, "", False, False, "", False)
        ' A zero reference means no signature has been adopted yet, so the first value read
        ' becomes the reference. If the controller itself sends 0, the reference stays 0 and is
        ' seeded again on the next call.
        If Me.m_intSignatureReference = 0 Then
            Me.m_intSignatureReference = CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolSignatureHasChanged)
            Utilities.WriteLoggerFile("DashBoard", "CopyData", Me.m_intControllerID, 0, String.Format("Start Signature With Value: {0}", Me.m_intSignatureReference), 0, True, False, "", False, True, "", False)
        End If
        ' A changed signature stops parsing here. The device list and silos keep their previous
        ' contents until SignaturesHasChanged adopts the new value.
        If Me.m_intSignatureReference <> CInt(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolSignatureHasChanged) Then
            Utilities.WriteLoggerFile("DashBoard", "CopyData", Me.m_intControllerID, 0, String.Format("Read New Signature Value: Current Value:{0} New Value read:{1}", Me.m_intSignatureReference, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolSignatureHasChanged), 0, True, False, "", False, True, "", False)
            Return
        End If
        Me.ReadDeviceData(index)
        ' After a failed device read, the error is cleared for the next call and the silos are not
        ' parsed, because the failed part may have left index partway through its records.
        If m_exReadError IsNot Nothing Then
            m_exReadError = Nothing
            Return
        End If
        Me.ReadSiloPart(index)
    End Sub

    ''' <summary>
    ''' Rebuilds the device list from relays, then sensors. Memory version 4 or below uses the
    ''' layered sensor layout, and later versions use the per-group layout.
    ''' </summary>
    Protected Sub ReadDeviceData(ByRef index As Integer)
        Try
            m_structDashBoard.m_listObjDevicesValues.Clear()
            ReadRelaysPart(index)
            If Me.m_intMemoryVersion <= 4 Then
                ReadSensorsPartLayers(index)
            Else
                ReadSensorsPart(index)
            End If

        Catch ex As Exception
            ' Only exceptions rethrown by the part readers land here. Record-level failures inside
            ' those readers set m_exReadError themselves and return normally.
            m_exReadError = ex
            Utilities.WriteErrorToFile("DashBoard", "ReadDeviceData", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        Finally

            ' FirstLoad is cleared after the first attempt, whether or not it succeeded.
            If FirstLoad Then
                FirstLoad = False
            End If
            If m_exReadError Is Nothing Then
                'We have read a complete package , let refresh the helper with the new values.
                If m_structDashBoard.m_listObjDevicesValues.Count Then
                    m_structDashBoard.m_listObjDevicesValuesHelper.Clear()
                    ' ToArray then ToList builds a new list holding the same cDeviceValue objects.
                    ' A later Clear on one list therefore does not empty the other.
                    Dim TempAr() As cDeviceValue = m_structDashBoard.m_listObjDevicesValues.ToArray
                    m_structDashBoard.m_listObjDevicesValuesHelper = TempAr.ToList()
                End If
            Else
                ' Error reading package for the DashBoard, let return the Helper.
                m_structDashBoard.m_listObjDevicesValues.Clear()
                ' Restores the last good list as a new list, so the helper survives the next Clear
                ' of the device list.
                Dim TempAr() As cDeviceValue = m_structDashBoard.m_listObjDevicesValuesHelper.ToArray
                m_structDashBoard.m_listObjDevicesValues = TempAr.ToList()
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Reads one record per displayed output device, minus the devices in the RDT5 group, which are
    ''' not part of this section. Each record is an Integer ID and a Short status. The group name
    ''' and card kind are looked up in the device map by that ID.
    ''' </summary>
    Friend Sub ReadRelaysPart(ByRef index As Integer)
        Dim tempControllerDevice As ControllerDevicesStatus
        Dim DeviceValue As cDeviceValue
        Dim TotalDevicesInOutDeviceMap As Short = m_objDevicesGroupsManager.TotalOutputDevicesConnectedForDisplay()
        Try
            If m_objDevicesGroupsManager.IsDeviceConnected("RDT5", TypeOfIO.Output_Device) Then
                ' Example: 20 displayed outputs with 4 of them in RDT5 give 16 relay records to
                ' read.
                Dim TempTotDev As Integer = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("RDT5", TypeOfIO.Output_Device)
                TotalDevicesInOutDeviceMap -= TempTotDev
            End If
            For DeviceNumber As Integer = 0 To (TotalDevicesInOutDeviceMap - 1)
                tempControllerDevice = Nothing
                Utilities.ElementConverterA(conv_buf, tempControllerDevice.DeviceID, DataDirection.ControllerToCAB, index)
                Utilities.ElementConverterA(conv_buf, tempControllerDevice.Status, DataDirection.ControllerToCAB, index)
                Try
                    Dim tmpKey As String = m_objDevicesGroupsManager.GroupKeyName(tempControllerDevice.DeviceID)
                    Dim tmpGroupID As UInteger = m_objDevicesGroupsManager.GroupIDByDeviceID(tempControllerDevice.DeviceID)
                    Dim tmpDeviceNumber As Integer = m_objDevicesGroupsManager.DeviceNumber(tempControllerDevice.DeviceID)
                    Dim CardKind As CARD_KIND = CARD_KIND.NONE
                    CardKind = m_objDevicesGroupsManager.GetDeviceCardType(tempControllerDevice.DeviceID)
                    ' Fans on a dry-contact card may report any nonzero status. It is squeezed to
                    ' 1 so that cDeviceValue maps it to the on string rather than falling back to
                    ' the raw number.
                    If tmpKey = "TunnelFan" OrElse tmpKey = "ExhaustFan" OrElse tmpKey = "StirFan" Then
                        If CardKind = CARD_KIND.RELAY_4_DRY_CONTACT_OUT Then
                            If tempControllerDevice.Status <> 0 Then
                                tempControllerDevice.Status = 1
                            End If
                        End If
                    End If
                    DeviceValue = New cDeviceValue(tmpKey, tmpKey, tempControllerDevice.DeviceID, tempControllerDevice.Status, 0, CardKind, "LangKey_On", "LangKey_Off", m_objValueConverterFunc)
                    m_structDashBoard.m_listObjDevicesValues.Add(DeviceValue)
                Catch ex As Exception
                    m_exReadError = ex
                    Utilities.WriteErrorToFile("MainScreen", "ReadRelaysPart", Me.m_intControllerID, 0, "Failed To Parse the Follow Output Device ID:" & tempControllerDevice.DeviceID, 0, False, "", Nothing, Nothing, Nothing)
                    ' A lookup failure stops the loop with index partway through the relay
                    ' records. The sensor part is still read afterwards, but the error flag makes
                    ' ReadDeviceData discard the whole list and restore the helper.
                    Exit For
                End Try

            Next
        Catch ex As Exception
            ' Anything outside the per-record handler is wrapped and rethrown for ReadDeviceData
            ' to catch.
            Throw New Exception("Failed To Read Relay Data:" & vbNewLine & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Layered layout: one fixed-width record per entry of the I/O map's InoutDevicesMap, each an
    ''' ID, a Short value and a zone byte. Records with an ID of 0 or below are still read, which
    ''' keeps index aligned, but they are not added.
    ''' </summary>
    Private Sub ReadSensorsPartLayers(ByRef index As Integer)
        Try
            Dim tempControllerSensor As ControllerSensorsStatus
            Dim DeviceValue As cDeviceValue
            For DeviceNumber As Integer = 0 To (m_objDevicesGroupsManager.IOMap.InoutDevicesMap.Count - 1)

                tempControllerSensor = Nothing
                Utilities.ElementConverterA(conv_buf, tempControllerSensor.SensorID, DataDirection.ControllerToCAB, index)
                Utilities.ElementConverterA(conv_buf, tempControllerSensor.Value, DataDirection.ControllerToCAB, index)
                Utilities.ElementConverterA(conv_buf, tempControllerSensor.IsActiveZone, DataDirection.ControllerToCAB, index)
                If tempControllerSensor.SensorID > 0 Then
                    Try
                        Dim tmpKey As String = m_objDevicesGroupsManager.GroupKeyName(tempControllerSensor.SensorID)
                        Dim CardKind As CARD_KIND = CARD_KIND.NONE
                        CardKind = m_objDevicesGroupsManager.GetDeviceCardType(tempControllerSensor.SensorID)
                        DeviceValue = New cDeviceValue(tmpKey, tmpKey, tempControllerSensor.SensorID, tempControllerSensor.Value, tempControllerSensor.IsActiveZone, CardKind, "LangKey_On", "LangKey_Off", m_objValueConverterFunc)
                        m_structDashBoard.m_listObjDevicesValues.Add(DeviceValue)
                    Catch ex As Exception
                        m_exReadError = ex
                        Utilities.WriteErrorToFile("MainScreen", "ReadSensorsPartLayers", Me.m_intControllerID, 0, "Failed To Parse the Follow Output Device ID:" & tempControllerSensor.SensorID, 0, False, "", Nothing, Nothing, Nothing)
                        Exit For
                    End Try
                End If
            Next

        Catch ex As Exception
            Throw New Exception("Failed To Read Sensors Data:" & vbNewLine & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Per-group layout: one record per input device without an analog multi-resolution card. The
    ''' ID is read first and resolved to a group because the width of the value depends on it:
    ''' EggCounter sends a UInt32 from V8 on, and every other group sends a Short. A zone byte
    ''' follows the value.
    ''' </summary>
    Private Sub ReadSensorsPart(ByRef index As Integer)
        Try
            Count_Without_Scale_Card = m_objDevicesGroupsManager.GetNumberOfDevicesWithoutCard(CARD_KIND.ANALOG_INPUT_MULTI_RESOLUTION)
            Dim tempControllerSensor As ControllerSensorsStatus
            Dim DeviceValue As cDeviceValue
            Dim tmpKey As String
            Dim CardKind As CARD_KIND
            Dim SensorValueInfo As Short
            Dim SensorValueEggCounter As UInt32
            For DeviceNumber As Integer = 0 To (Count_Without_Scale_Card - 1)
                tempControllerSensor = Nothing
                ' Reset on each pass so that a record with no valid ID reads its value as a Short
                ' instead of inheriting the previous record's group.
                tmpKey = Nothing
                Utilities.ElementConverterA(conv_buf, tempControllerSensor.SensorID, DataDirection.ControllerToCAB, index)
                If tempControllerSensor.SensorID > 0 Then
                    Try
                        tmpKey = m_objDevicesGroupsManager.GroupKeyName(tempControllerSensor.SensorID)
                        CardKind = m_objDevicesGroupsManager.GetDeviceCardType(tempControllerSensor.SensorID)
                    Catch ex As Exception
                        ' A failed lookup is recorded but the loop goes on, so the rest of the
                        ' record is still consumed. ReadDeviceData then discards the whole list.
                        m_exReadError = ex
                        Utilities.WriteErrorToFile("MainScreen", "ReadSensorsPart", Me.m_intControllerID, 0, "Failed To Parse the Follow Input Device ID:" & tempControllerSensor.SensorID, 0, False, "", Nothing, Nothing, Nothing)
                    End Try
                End If
                Dim DoColecScaleValue As Object
                If tmpKey = "EggCounter" And m_enumTableVersion >= TableVersion.ticky_V8 Then
                    Utilities.ElementConverterA(conv_buf, SensorValueEggCounter, DataDirection.ControllerToCAB, index)
                    DoColecScaleValue = SensorValueEggCounter
                Else
                    Utilities.ElementConverterA(conv_buf, SensorValueInfo, DataDirection.ControllerToCAB, index)
                    DoColecScaleValue = SensorValueInfo
                End If
                Utilities.ElementConverterA(conv_buf, tempControllerSensor.IsActiveZone, DataDirection.ControllerToCAB, index)
                If tempControllerSensor.SensorID > 0 Then
                    Try
                        Dim Temp As String = $"GroupName: {tmpKey},   CardKind {CardKind} SensorValueInfo.Value {DoColecScaleValue}"
                        Utilities.WriteLoggerFile("MainScreen", "ReadSensorsPart", Me.m_intControllerID, 0, Temp, 0, True, False, "", False, False, "", False)

                        ' Devices from this layout get "PP_OFF" as their off text, where relays
                        ' get "LangKey_Off".
                        DeviceValue = New cDeviceValue(tmpKey, tmpKey, tempControllerSensor.SensorID, DoColecScaleValue, tempControllerSensor.IsActiveZone, CardKind, "LangKey_On", "PP_OFF", m_objValueConverterFunc)
                        m_structDashBoard.m_listObjDevicesValues.Add(DeviceValue)
                    Catch ex As Exception
                        m_exReadError = ex
                        Utilities.WriteErrorToFile("MainScreen", "ReadSensorsPart", Me.m_intControllerID, 0, "Failed To Parse the Follow Input Device ID:" & tempControllerSensor.SensorID, 0, False, "", Nothing, Nothing, Nothing)
                        Exit For
                    End Try
                End If
            Next

        Catch ex As Exception
            Throw New Exception("Failed To Read Relay Data:" & vbNewLine & ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the silo inventory with one record for each slot up to the Silo input group's
    ''' maximum size, each an Integer ID, value and maximum. Entries are added under DeviceNumber +
    ''' 1, so the first record is silo 1. The GroupKeyName call acts as a check: if it throws, the
    ''' record is logged and not added.
    ''' </summary>
    Protected Sub ReadSiloPart(ByRef index As Integer)
        m_structDashBoard.m_IntSiloInventory.Clear()
        Try
            Dim tempControllerSilo As ControllerSiloStatus
            For DeviceNumber As Integer = 0 To (m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.Input_Device) - 1)
                tempControllerSilo = New ControllerSiloStatus()
                Utilities.ElementConverterA(conv_buf, tempControllerSilo.SiloID, DataDirection.ControllerToCAB, index)
                Utilities.ElementConverterA(conv_buf, tempControllerSilo.Value, DataDirection.ControllerToCAB, index)
                Utilities.ElementConverterA(conv_buf, tempControllerSilo.MaxValue, DataDirection.ControllerToCAB, index)
                Try

                    Dim GroupKeyNem = m_objDevicesGroupsManager.GroupKeyName(tempControllerSilo.SiloID)
                    m_structDashBoard.m_IntSiloInventory.Add(DeviceNumber + 1, tempControllerSilo)
                Catch ex As Exception
                    Utilities.WriteErrorToFile("DashBoard", "ReadSiloPart", Me.m_intControllerID, 0, "Failed To Parse the Follow Silo ID:" & tempControllerSilo.SiloID & " " & ex.Message, 0, False, "", Nothing, Nothing, Nothing)
                    tempControllerSilo.Value = -100
                End Try

            Next

        Catch ex As Exception
            ' An error outside a single record ends the silo part, leaving the inventory with the
            ' entries added so far.
            Utilities.WriteErrorToFile("DashBoard", "ReadSiloPart", 0, 0, "Failed To Read Silo Data:" & ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the status object field by field in the block's fixed order. Each read is typed by the
    ''' field it fills and moves index on, so inserting, reordering or retyping a field shifts
    ''' everything after it. Wind speed, direction and rain are skipped only for V1, and WOD
    ''' pressure for V1 to V5 and V1_BigMemory. Later fields appear from V2, V3, V4, V5, V6, V7 and
    ''' V9 on.
    ''' </summary>
    Protected Sub ReadStatusAndInfoData(ByRef index As Integer, ByVal table_version As TableVersion)

        Dim tempValue As Single

        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCurrentLevelCFM, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intDailyFeed, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intDailyWater, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAverageWeight, DataDirection.ControllerToCAB, index)
        If table_version <> TableVersion.ticky_V1 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWindSpeed, DataDirection.ControllerToCAB, index)
        End If

        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intFeedConsumption, DataDirection.ControllerToCAB, index)
        ' The first case is empty on purpose: these versions send no WOD pressure.
        Select Case table_version
            Case TableVersion.ticky_V1, TableVersion.ticky_V2, TableVersion.ticky_V3, TableVersion.ticky_V4, TableVersion.ticky_V5, TableVersion.ticky_V1_BigMemory
            Case Else
                Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWodPressure, DataDirection.ControllerToCAB, index)
        End Select
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intFeedConsumptionRate, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCurrentBirdsCountInHouse, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCFMPercentage, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intBirdsLivability, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intPressure, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTargetPressure, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intFlock, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intDay, DataDirection.ControllerToCAB, index)
        If table_version <> TableVersion.ticky_V1 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWindDir, DataDirection.ControllerToCAB, index)
        End If
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTime, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycleTime, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intNumberOfWeights, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTemperatureOffset, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTargetTemperature, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAverageTemperature, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intHouseTemperature, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTunnelTemperature, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intOutsideTemperature, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listIntEmergencyTemperature1, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listIntEmergencyTemperature2, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWindChillTemperature, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAtticTemperature, DataDirection.ControllerToCAB, index)
        If table_version >= TableVersion.ticky_V2 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intEggRoomTemperature, DataDirection.ControllerToCAB, index)
        End If
        If table_version >= TableVersion.ticky_V3 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWorkRoomTemperature, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intFeedAreaTemperature, DataDirection.ControllerToCAB, index)
        End If
        If table_version >= TableVersion.ticky_V6 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intWaterTemperature, DataDirection.ControllerToCAB, index)
        End If
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intStatus, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intBroodinZone, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intVentMode, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intVentStagePrecition, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCycle, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intHumidityAverage, DataDirection.ControllerToCAB, index)
        If table_version <> TableVersion.ticky_V1 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_IsRaining, DataDirection.ControllerToCAB, index)
        End If
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolSignatureHasChanged, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAlarmFlag, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolIsControllerLocked, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intCurrentUser, DataDirection.ControllerToCAB, index)
        If table_version >= TableVersion.ticky_V2 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_MinStage, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_MaxStage, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_HumEggRoom, DataDirection.ControllerToCAB, index)
        End If
        If table_version >= TableVersion.ticky_V4 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_IsFeeding, DataDirection.ControllerToCAB, index)
        End If
        ' The V6 block (THI and table warning) comes before the V5 block in the buffer. The order
        ' of these If blocks is the buffer order, not the version order.
        If table_version >= TableVersion.ticky_V6 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.THI, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_boolTableWarning, DataDirection.ControllerToCAB, index)
        End If
        If table_version >= TableVersion.ticky_V5 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_FemalesAverageWeight, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_MalesAverageWeight, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_FemalesNoOfWeights, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_MalesNoOfWeights, DataDirection.ControllerToCAB, index)
        End If
        If table_version >= TableVersion.ticky_V7 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_WaterFeedRate, DataDirection.ControllerToCAB, index)
        End If
        If table_version >= TableVersion.ticky_V9 Then
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyMaleMortality, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyFemaleMortality, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyMaleCult, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyFemaleCult, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyMaleMoved, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_totalDailyFemaleMoved, DataDirection.ControllerToCAB, index)
            Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_separateMaleFemale, DataDirection.ControllerToCAB, index)
            ' Updates a value reached through the cPlatinumTable type rather than this instance,
            ' so it is visible beyond this dashboard. Any nonzero byte means male and female are
            ' separate.
            cPlatinumTable.SeparateFemaleMale = IIf(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_separateMaleFemale = 0, False, True)
        End If
        ' The switch and reminder flags follow the versioned blocks for every version.
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intSwitchChangeFlag, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(conv_buf, m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTempReminderFlag, DataDirection.ControllerToCAB, index)


        ' Weights arrive in thousandths. Insert(0) reverses the order, so the first of the ten
        ' values read ends up last in the list.
        m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast10DaysAvgWeight.Clear()
        For index1 As Integer = 1 To 10
            Utilities.ElementConverterA(conv_buf, tempValue, DataDirection.ControllerToCAB, index)
            m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast10DaysAvgWeight.Insert(0, WeightToViewNoFormat(tempValue / 1000))
        Next
        ' The same list as m_listLast10DaysTargetWeight, since Visual Basic names are not
        ' case-sensitive.
        m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast10DaystargetWeight.Clear()
        For index1 As Integer = 1 To 10
            Utilities.ElementConverterA(conv_buf, tempValue, DataDirection.ControllerToCAB, index)
            m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast10DaystargetWeight.Insert(0, WeightToViewNoFormat(tempValue / 1000))
        Next
        m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast24HrsAvgTemperature.Clear()
        For index1 As Integer = 1 To 24
            Utilities.ElementConverterA(conv_buf, tempValue, DataDirection.ControllerToCAB, index)
            ' A raw 100 is stored as -9999, the IgnoredValue, and anything else goes through
            ' ACTempToView. IIf evaluates both arguments, so ACTempToView runs even for 100. These
            ' lists keep the read order because they use Add, not Insert.
            tempValue = CSng(IIf(tempValue = 100, -9999, ACTempToView(tempValue, False)))
            m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast24HrsAvgTemperature.Add(tempValue)
        Next
        m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast24HrsTargetTemperature.Clear()
        For index1 As Integer = 1 To 24
            Utilities.ElementConverterA(conv_buf, tempValue, DataDirection.ControllerToCAB, index)
            tempValue = CSng(IIf(tempValue = 100, -9999, ACTempToView(tempValue, False)))
            m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast24HrsTargetTemperature.Add(tempValue)
        Next
        ' The GraphData fields point at the same list instances, so they change whenever these
        ' lists are refilled.
        Me.m_objLast24HoursTemeratureData.AvgData = DirectCast(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast24HrsAvgTemperature, List(Of Single))
        Me.m_objLast24HoursTemeratureData.TargetData = DirectCast(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast24HrsTargetTemperature, List(Of Single))
        Me.m_objLast10DaysWeightData.AvgData = DirectCast(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast10DaysAvgWeight, List(Of Single))
        Me.m_objLast10DaysWeightData.TargetData = DirectCast(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_listLast10DaysTargetWeight, List(Of Single))

        ' In tunnel mode the average-temperature field is overwritten with the tunnel temperature.
        ' AvrageTemperature then reports the tunnel temperature until the next read.
        If Vent_Mode = eFanMode.eMax Then
            m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intAverageTemperature = m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTunnelTemperature
        End If

        ' Time-only text used by TimeStatusBar, Hour and Minute. It is set last, so it reflects
        ' only a status section that was parsed to the end.
        Me.m_strTimeStatusBar = CType(Utilities.FromDosTimeFormatToTime(m_structDashBoard.m_objDashBoardStatusAndInfoData.m_intTime, Date_Part.TimeOnly), String)
    End Sub
    ''' <summary>
    ''' Nothing until the first status section has been parsed.
    ''' </summary>
    Protected m_strTimeStatusBar As String
End Class
