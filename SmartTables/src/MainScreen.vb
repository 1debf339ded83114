' Decodes the controller's main screen status block and turns its values into display strings for
' a smart table. ReadMainScreen fills conv_buf, either from the table's file when offline or
' through the message assembly with command ID 11. CopyData then walks that buffer field by field
' into a private MainScreen_Struct and calls ParseMainScreenData, which builds the scaled
' temperature strings and the list of relay device groups. The read-only properties read only that
' struct and those two lists, so they are meaningful only after CopyData has run. Relay-based
' properties check the group list first and then a fixed relay slot. Sentinel raw values come back
' as placeholder text such as "N/A" or "- - -".
Imports DevicesGroupsManager
Imports DalnoMex.Utilities
Imports DeviceManager
Imports SolnoLio
Imports SolnoLio.cTableObj
Imports DalnoMex

Public Class MainScreen
    Inherits cSmartTable

#Region "Consts"
    ''' <summary>
    ''' Raw VentMode codes that Vent_Mode maps to its own status numbers; any other code falls back
    ''' to 1.
    ''' </summary>
    Private Const NATURAL_MODE As Int16 = 1
    Private Const TUNNEL_MODE As Int16 = 2
    ''' <summary>
    ''' Cycle_Status codes; Cycle, CycleStatus and IsCycleOn treat any value other than these two as
    ''' off.
    ''' </summary>
    Friend Const CYCLE_STATUS_OFF As Byte = 1
    Friend Const CYCLE_STATUS_ON As Byte = 2
    ''' <summary>
    ''' Indexes into MainScreen_Struct.AnalogOutput, which holds four entries (0 to 3).
    ''' </summary>
    Private Const VAR_HEAT_INDEX As Byte = 2
    Private Const VAR_FAN_INDEX As Byte = 1
    Private Const TRIAC_INDEX As Byte = 0
    Private Const INLET_INDEX As Byte = 1
#End Region

#Region "Class Members"
    Protected m_objDeviceManager As DeviceManager.clsDeviceGroup
    Protected m_objDevicesGroupsManager As DevicesGroupsManager.cDevicesGroupsManager
    ''' <summary>
    ''' Device group of each relay in relay order, rebuilt on every parse. The relay properties test
    ''' it with Contains, so a group counts as present if any of the ten relays carries it;
    ''' duplicates are kept.
    ''' </summary>
    Protected m_listRelaysMainScreeen As New List(Of DevicesGroups)
    Protected m_listAnalogOutputsMainScreen As New List(Of Analog_Outputs)
    Private m_structMainScreen As New MainScreen_Struct
    ''' <summary>
    ''' Three scaled temperature strings, one per entry of TemperatureSensorsRead, refilled on every
    ''' parse. The list is empty until CopyData has run.
    ''' </summary>
    Private m_listIntTemperatureValues As New List(Of String)
    Private m_strVentMode As String
#End Region

#Region "Ctor"
    Public Sub New()
        MyBase.New()
        ' Command ID passed to ReadMessage to select the main screen block.
        m_intTableCommandID = 11
    End Sub
#End Region

#Region "Methods"

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Adds nothing beyond the base table setup.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Reads the main screen block into conv_buf through the message assembly (offline, from the
    ''' table's file). Returns 0, the protocol's no-error code, or the error the assembly reports.
    ''' </summary>
    Public Function ReadMainScreen(ByVal Primary As Byte, ByVal ReloadProtocolConfig As Boolean) As Integer
        ' Offline, ReadData supplies the block and its Boolean result is mapped to 0 or -1, so -1
        ' here means the file read failed rather than a protocol error.
        If WorksOffline Then Return If(ReadData(Primary), 0, -1)
        ' ReDim takes an upper bound, so the buffer grows to m_intTotalTableDataSize + 1 elements;
        ' for example, a size of 200 gives indexes 0 to 200. A buffer whose length equals the size
        ' is also grown, and Preserve keeps its existing contents.
        If conv_buf Is Nothing OrElse conv_buf.Length <= m_intTotalTableDataSize Then ReDim Preserve conv_buf(m_intTotalTableDataSize)
        ' A successful read returns 0 at once; the assembly is asked for its error code only when
        ' the read fails.
        If m_objCommunicationMessageAssembly.ReadMessage(conv_buf, Primary, m_intTableCommandID, CUShort(m_intTotalTableDataSize), 0US, CByte(m_enumTableVersion), 0, False, ReloadProtocolConfig) Then Return 0
        Return CInt(m_objCommunicationMessageAssembly.GetProtocolError())
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' buff_offset starts at 1 and is shared by every converter call below, so the order of
        ' these calls defines the block layout. Inserting, removing or reordering a call shifts
        ' every later field.
        Dim buff_offset As Integer = 1, i As Int32

        ' Copy all common alarm parts of table object from and to buffer 
        MyBase.GetAlarmsPart(buff_offset, m_structMainScreen.Net_Alarm)

        Dim shtValue As Int16
        Dim shtIOState As Int16
        Dim intDeviceID As Integer

        'Start Parsing
        For j As Int16 = 0 To m_structMainScreen.Relays.Length - 1
            ' IONumber is 1-based: relay slot 0 becomes IO 1 and slot 9 becomes IO 10.
            m_structMainScreen.Relays(j).IONumber = j + 1

            ' Each relay takes three elements in this order: device ID (Integer), IO state (Int16)
            ' and a value (Int16).
            ElementConverterA(conv_buf, intDeviceID, data_direction, buff_offset)
            m_structMainScreen.Relays(j).DeviceID.DeviceID = intDeviceID
            ElementConverterA(conv_buf, shtIOState, data_direction, buff_offset)
            m_structMainScreen.Relays(j).IOState = CType(shtIOState, IO_STATE)
            ' This call passes over the relay's third element, which keeps the fields after the
            ' relay loop in line with the block layout.
            ElementConverterA(conv_buf, shtValue, data_direction, buff_offset)
        Next

        ElementConverterA(conv_buf, m_structMainScreen.Water, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.Feed, data_direction, buff_offset)

        ElementConverterA(conv_buf, m_structMainScreen.WindDirection, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.WindSpeed, data_direction, buff_offset)


        ElementConverterA(conv_buf, m_structMainScreen.Time, data_direction, buff_offset)

        ElementConverterA(conv_buf, m_structMainScreen.Cycle_Status, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.Cycle_Total_On, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.Cycle_Total_Off, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.Cycle_Left, data_direction, buff_offset)

        ElementConverterA(conv_buf, m_structMainScreen.Growth_Day, data_direction, buff_offset)

        ElementConverterA(conv_buf, m_structMainScreen.Humidity, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.AverageTemperature, data_direction, buff_offset)

        ' The array size in MainScreen_Struct fixes the count at three readings, so changing that
        ' size changes how many elements are consumed here.
        For i = 0 To m_structMainScreen.TemperatureSensorsRead.Length - 1
            ElementConverterA(conv_buf, m_structMainScreen.TemperatureSensorsRead(i), data_direction, buff_offset)
        Next

        ElementConverterA(conv_buf, m_structMainScreen.OutsideTemperatureRead, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.TargetTemperature, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.Target_Humidity, data_direction, buff_offset)

        ' Four analog outputs, then two curtain positions, again sized by MainScreen_Struct.
        For i = 0 To m_structMainScreen.AnalogOutput.Length - 1
            ElementConverterA(conv_buf, m_structMainScreen.AnalogOutput(i), data_direction, buff_offset)
        Next

        For i = 0 To m_structMainScreen.CurtainPosition.Length - 1
            ElementConverterA(conv_buf, m_structMainScreen.CurtainPosition(i), data_direction, buff_offset)
        Next

        ElementConverterA(conv_buf, m_structMainScreen.Triac, data_direction, buff_offset)

        ' The last three fields are declared as Byte in MainScreen_Struct.
        ElementConverterA(conv_buf, m_structMainScreen.VentMode, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.HumidityTreatment, data_direction, buff_offset)
        ElementConverterA(conv_buf, m_structMainScreen.Light_Status, data_direction, buff_offset)

        'Convert and compute all the needed data.
        ParseMainScreenData()

    End Sub

    ' Function to parse the data for this type of table object.
    Private Sub ParseMainScreenData()
        Dim i As Int32

        ''Clear Data in Lists
        m_listIntTemperatureValues.Clear()
        ' Each raw reading is divided by 100 and turned into text; for example, 2350 becomes
        ' "23.5", and a raw 10000 or 10100 becomes "100" or "101", the sentinels that
        ' TemperatureSensor looks for. CStr follows the current culture's decimal separator.
        m_listIntTemperatureValues.AddRange({CStr((m_structMainScreen.TemperatureSensorsRead(0) / 100)), CStr((m_structMainScreen.TemperatureSensorsRead(1) / 100)), CStr((m_structMainScreen.TemperatureSensorsRead(2) / 100))})

        'Clear Data
        m_listRelaysMainScreeen.Clear()

        ' Go all over relays struct
        For i = 0 To m_structMainScreen.Relays.Length - 1
            Dim m_enumDeviceGroup As DevicesGroups

            ' Each relay's DeviceID.GroupID is cast to DevicesGroups, so list position i matches
            ' relay slot i.
            m_enumDeviceGroup = CType(m_structMainScreen.Relays(i).DeviceID.GroupID, DevicesGroups)
            m_listRelaysMainScreeen.Add(m_enumDeviceGroup)
        Next

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Field order here mirrors the order CopyData uses. Array declarations give upper bounds, so
    ''' Relays has 10 entries, TemperatureSensorsRead 3, AnalogOutput 4 and CurtainPosition 2, and
    ''' CopyData's loops take their counts from these sizes.
    ''' </summary>
    Private Class MainScreen_Struct
        Public Net_Alarm As New SolnoLio.cNetAlarm
        Public Relays(9) As DeviceManager.structIOAttribute
        Public Water As UInteger
        Public Feed As UInteger
        Public WindDirection As Int32
        Public WindSpeed As Int32
        Public Time As Int16
        Public Cycle_Status As Int16
        Public Cycle_Total_On As Int16
        Public Cycle_Total_Off As Int16
        Public Cycle_Left As Int16
        Public Growth_Day As Int16
        Public Humidity As Int16
        Public AverageTemperature As Int16
        Public TemperatureSensorsRead(2) As Int16
        Public OutsideTemperatureRead As Int16
        Public TargetTemperature As Int16
        Public Target_Humidity As Int16
        Public AnalogOutput(3) As Int16

        Public CurtainPosition(1) As Int16
        Public Triac As Int16

        Public VentMode As Byte
        Public HumidityTreatment As Byte
        Public Light_Status As Byte
    End Class

    Public ReadOnly Property Net_Alarm As cNetAlarm
        Get
            Return m_structMainScreen.Net_Alarm
        End Get
    End Property


    Default Public ReadOnly Property TemperatureSensor(RequestedTemp As modConst.TemeratureSensors, Optional ByVal ForCalibration As Boolean = False) As String
        Get
            ' The sensor-3 function setting can answer a request before the normal lookup. When it
            ' is disabled, an outside-sensor request returns the third stored value. In
            ' outside-temperature mode, a sensor-3 request returns the raw OutsideTemperatureRead,
            ' not divided by 100. Every other combination falls through to the lookup below.
            Select Case TemperatureSensor3Function
                Case DalnoMex.TemperatureSensor3Function.Disabled
                    If (RequestedTemp = modConst.TemeratureSensors.OutsideTemeratureSensor) Then Return m_listIntTemperatureValues(2)
                Case DalnoMex.TemperatureSensor3Function.Outside_Temp_Mode
                    If RequestedTemp = modConst.TemeratureSensors.TemeratureSensor3 Then
                        Return CStr(m_structMainScreen.OutsideTemperatureRead)
                    End If
                Case Else
            End Select

            ' The numeric value of RequestedTemp indexes the three-entry list, so only 0 to 2 are
            ' valid, and an empty list (before CopyData) throws. The string is compared with
            ' numbers: "100" (raw 10000) gives "N/A", "101" (raw 10100) gives "- - -", and a value
            ' such as "23.5" is returned as it is.
            Select Case m_listIntTemperatureValues(RequestedTemp)
                Case 100
                    'No Sensor
                    Return "N/A"
                Case 101
                    'Corupted
                    Return "- - -"
                Case Else
                    Return m_listIntTemperatureValues(RequestedTemp)
            End Select


        End Get
    End Property

    ''' <summary>
    ''' Raw values are in hundredths. Exactly 10100 or 10000 gives the placeholder "- - - ", with a
    ''' trailing space. Any other value returns the quotient converted to text; for example, -250
    ''' gives "-2.5".
    ''' </summary>
    Public ReadOnly Property OutsideTemperatureRead As String
        Get
            If (m_structMainScreen.OutsideTemperatureRead / 100) = 101 Then
                Return "- - - "
            ElseIf (m_structMainScreen.OutsideTemperatureRead / 100) = 100 Then
                Return "- - - " 'Probe not installed
            Else
                Return m_structMainScreen.OutsideTemperatureRead / 100
            End If
        End Get
    End Property


    ''' <summary>
    ''' Same scaling and sentinels as OutsideTemperatureRead; for example, 2200 returns "22".
    ''' </summary>
    Public ReadOnly Property TargetTemperature As String
        Get
            If (m_structMainScreen.TargetTemperature / 100) = 101 Then
                Return "- - - "
            ElseIf (m_structMainScreen.TargetTemperature / 100) = 100 Then
                Return "- - - "  'Probe not installed
            Else
                Return m_structMainScreen.TargetTemperature / 100
            End If

        End Get
    End Property


    ''' <summary>
    ''' Same rules again: a raw 10000 or 10100 yields "- - - ", and 2150 yields "21.5".
    ''' </summary>
    Public ReadOnly Property AverageTemperature As String
        Get
            If (m_structMainScreen.AverageTemperature / 100) = 101 Then
                Return "- - - "
            ElseIf (m_structMainScreen.AverageTemperature / 100) = 100 Then
                Return "- - - "
            Else
                Return m_structMainScreen.AverageTemperature / 100
            End If

        End Get
    End Property

    ''' <summary>
    ''' Humidity is in tenths, with -10 marking no reading. For example, 655 gives "65.5", while -10
    ''' gives "- - -", without the trailing space the temperature placeholders use.
    ''' </summary>
    Public ReadOnly Property Humidity As String
        Get
            If m_structMainScreen.Humidity = -10 Then
                Return "- - -"
            Else
                Return m_structMainScreen.Humidity / 10
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same tenths scaling and -10 marker as Humidity; for example, 600 gives "60".
    ''' </summary>
    Public ReadOnly Property Target_Humidity As String
        Get
            If m_structMainScreen.Target_Humidity = -10 Then
                Return "- - -"
            Else
                Return m_structMainScreen.Target_Humidity / 10
            End If
        End Get
    End Property

    ''' <summary>
    ''' Maps the raw mode to a different numbering: 1 (natural) gives 4, 2 (tunnel) gives 2, and
    ''' every other value, 0 included, gives 1.
    ''' </summary>
    Public ReadOnly Property Vent_Mode As Byte
        Get
            Dim m_bytVentStatus As Byte = Convert.ToByte(1)

            Select Case m_structMainScreen.VentMode
                Case NATURAL_MODE
                    m_bytVentStatus = Convert.ToByte(4)
                Case TUNNEL_MODE
                    m_bytVentStatus = Convert.ToByte(2)

            End Select
            Return m_bytVentStatus
        End Get

    End Property

    ''' <summary>
    ''' Builds a text key by appending the raw value, so 0 gives "SM_OFF_ON0" and 1 gives
    ''' "SM_OFF_ON1"; values of 2 and above give "N/A". The relay properties below build the same
    ''' kind of key.
    ''' </summary>
    Public ReadOnly Property HumidityTreatment As String
        Get
            Select Case m_structMainScreen.HumidityTreatment
                Case 0 To 1
                    Return "SM_OFF_ON" & m_structMainScreen.HumidityTreatment
                Case Else
                    Return "N/A"
            End Select
        End Get
    End Property

    Public ReadOnly Property Growth_Day As Int16
        Get
            Return m_structMainScreen.Growth_Day
        End Get
    End Property

    ''' <summary>
    ''' Only statuses 1 and 2 append the remaining count after the label; for example, status 2 with
    ''' Cycle_Left 15 gives LANG_KEY_ON_OFF(1) followed by ": 15". Unknown statuses show the off
    ''' label with no count.
    ''' </summary>
    Public ReadOnly Property Cycle As String
        Get
            If m_structMainScreen.Cycle_Status = CYCLE_STATUS_OFF Then
                Return LANG_KEY_ON_OFF(0) & ": " & m_structMainScreen.Cycle_Left

            ElseIf m_structMainScreen.Cycle_Status = CYCLE_STATUS_ON Then
                Return LANG_KEY_ON_OFF(1) & ": " & m_structMainScreen.Cycle_Left

            Else
                Return LANG_KEY_ON_OFF(0)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Like Cycle, but without the count; unknown statuses read as off.
    ''' </summary>
    Public ReadOnly Property CycleStatus As String
        Get
            If m_structMainScreen.Cycle_Status = CYCLE_STATUS_OFF Then
                Return LANG_KEY_ON_OFF(0)

            ElseIf m_structMainScreen.Cycle_Status = CYCLE_STATUS_ON Then
                Return LANG_KEY_ON_OFF(1)

            Else
                Return LANG_KEY_ON_OFF(0)
            End If
        End Get
    End Property

    Public ReadOnly Property CycleTime As String
        Get
            Return m_structMainScreen.Cycle_Left
        End Get
    End Property

    ''' <summary>
    ''' True only for status 2; status 1 and any unknown code give False.
    ''' </summary>
    Public ReadOnly Property IsCycleOn As Boolean
        Get
            If m_structMainScreen.Cycle_Status = CYCLE_STATUS_OFF Then
                Return False

            ElseIf m_structMainScreen.Cycle_Status = CYCLE_STATUS_ON Then
                Return True

            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property Feed As UInteger
        Get
            Return m_structMainScreen.Feed
        End Get
    End Property

    Public ReadOnly Property Water As UInteger
        Get
            Return m_structMainScreen.Water
        End Get
    End Property

    ''' <summary>
    ''' The caller decides whether the output exists. When Exist is True, the analog output at index
    ''' 2 is returned as text; otherwise the placeholder is returned.
    ''' </summary>
    Public ReadOnly Property VariableHeat(ByVal Exist As Boolean) As String
        Get

            Select Case Exist
                Case True
                    Return m_structMainScreen.AnalogOutput(VAR_HEAT_INDEX)
                Case Else
                    Return "- - -"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns Object: the Int16 output when Exist is True and a String placeholder otherwise, so
    ''' the type callers receive depends on the branch.
    ''' </summary>
    Public ReadOnly Property VariableFan1(ByVal Exist As Boolean) As Object
        Get

            Select Case Exist
                Case True
                    Return m_structMainScreen.AnalogOutput(VAR_FAN_INDEX)
                Case Else
                    Return "- - -"
            End Select
        End Get
    End Property

    Public ReadOnly Property VariableFan2(ByVal Exist As Boolean) As Object
        Get

            Select Case Exist
                Case True
                    Return m_structMainScreen.AnalogOutput(VAR_HEAT_INDEX)
                Case Else
                    Return "- - -"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Same Object rule as VariableFan1: the Int16 at analog index 1, or a String placeholder.
    ''' </summary>
    Public ReadOnly Property Inlet(ByVal Exist As Boolean) As Object
        Get

            Select Case Exist
                Case True
                    Return m_structMainScreen.AnalogOutput(INLET_INDEX)
                Case Else
                    Return "- - -"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A relay state is shown only when some relay belongs to Atmospheric_Light. Smart type 8 reads
    ''' the last relay (index 9), and every other type reads relay 1; the chosen slot's own group is
    ''' not checked. The state's integer value is appended to the key prefix, so a state of value 1
    ''' gives "SM_OFF_ON1".
    ''' </summary>
    Public ReadOnly Property Light(ByVal m_enumSmartType As Byte) As String
        Get

            If m_listRelaysMainScreeen.Contains(DevicesGroups.Atmospheric_Light) Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(9).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(1).IOState)

                End Select
            Else
                Return "----"
            End If

        End Get
    End Property


    ''' <summary>
    ''' Requires the group to appear somewhere in the relay list and relay 3 itself to be in that
    ''' group with device number 0. Only then is CurtainPosition(0) returned as a whole number.
    ''' "And" evaluates both sides every time.
    ''' </summary>
    Public ReadOnly Property Curtain_Pos1() As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Screen_Curtains_Open_Close) Then


                If (m_structMainScreen.Relays(3).DeviceID.GroupID = DevicesGroups.Screen_Curtains_Open_Close) And (m_structMainScreen.Relays(3).DeviceID.DeviceNumber = 0) Then
                    Return CInt(m_structMainScreen.CurtainPosition(0))
                Else
                    Return "----"
                End If
            Else
                Return "----"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Same rule with relay 5, device number 1 and CurtainPosition(1).
    ''' </summary>
    Public ReadOnly Property Curtain_Pos2() As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Screen_Curtains_Open_Close) Then


                If (m_structMainScreen.Relays(5).DeviceID.GroupID = DevicesGroups.Screen_Curtains_Open_Close) And (m_structMainScreen.Relays(5).DeviceID.DeviceNumber = 1) Then
                    Return CInt(m_structMainScreen.CurtainPosition(1))
                Else
                    Return "----"
                End If
            Else
                Return "----"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Converts hundredths to text, so 1250 gives "12.5"; no sentinel is checked, unlike the
    ''' temperatures.
    ''' </summary>
    Public ReadOnly Property WindDirection() As String
        Get
            Return m_structMainScreen.WindDirection / 100
        End Get
    End Property

    ''' <summary>
    ''' Same hundredths scaling as WindDirection, with no sentinel check.
    ''' </summary>
    Public ReadOnly Property WindSpeed() As String
        Get
            Return m_structMainScreen.WindSpeed / 100
        End Get
    End Property

    Public ReadOnly Property Time As String
        Get
            Return FromNumToTime(m_structMainScreen.Time)
        End Get
    End Property

    ''' <summary>
    ''' Both smart-type branches read relay 0, so the type does not change the result; the group
    ''' test covers any relay.
    ''' </summary>
    Public ReadOnly Property Floor_Heat(ByVal m_enumSmartType As Byte) As String
        Get

            If m_listRelaysMainScreeen.Contains(DevicesGroups.Floor_Heat) Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(0).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(0).IOState)

                End Select
            Else
                Return "----"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Group Heat_Controls, relay slot 1; both branches read the same relay.
    ''' </summary>
    Public ReadOnly Property Room_Heat(ByVal m_enumSmartType As Byte) As String
        Get

            If m_listRelaysMainScreeen.Contains(DevicesGroups.Heat_Controls) Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(1).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(1).IOState)

                End Select
            Else
                Return "----"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Group Cooling_Controls, relay slot 2; both branches read the same relay.
    ''' </summary>
    Public ReadOnly Property Cooling(ByVal m_enumSmartType As Byte) As String
        Get

            If m_listRelaysMainScreeen.Contains(DevicesGroups.Cooling_Controls) Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(2).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(2).IOState)

                End Select
            Else
                Return "----"
            End If
        End Get
    End Property

    ''' <summary>
    ''' The group test runs over all relays, while the device-number test looks only at relay 0.
    ''' Relay 0 therefore need not be an exhauster itself for its state to show, as long as some
    ''' relay is.
    ''' </summary>
    Public ReadOnly Property Fan1(ByVal m_enumSmartType As Byte) As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_2_speeds) And m_structMainScreen.Relays(0).DeviceID.DeviceNumber = 0 Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(0).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(0).IOState)

                End Select
            Else
                Return "----"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Same pattern as Fan1, using relay slot 1 and device number 1.
    ''' </summary>
    Public ReadOnly Property Fan2(ByVal m_enumSmartType As Byte) As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_2_speeds) And m_structMainScreen.Relays(1).DeviceID.DeviceNumber = 1 Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(1).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(1).IOState)

                End Select
            Else
                Return "----"
            End If
        End Get
    End Property

    ''' <summary>
    ''' For every smart type, reads relay 2 with device number 2; the two branches are identical.
    ''' </summary>
    Public ReadOnly Property Fan5(ByVal m_enumSmartType As Byte) As String
        Get
            Select Case m_enumSmartType
                Case 8
                    If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_ON_OFF) And m_structMainScreen.Relays(2).DeviceID.DeviceNumber = 2 Then
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(2).IOState)
                    Else
                        Return "----"
                    End If
                Case Else
                    If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_ON_OFF) And m_structMainScreen.Relays(2).DeviceID.DeviceNumber = 2 Then
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(2).IOState)
                    Else
                        Return "----"
                    End If
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Exhausters_ON_OFF fans map to fixed relay slots and device numbers: Fan3 uses slot 5 with
    ''' number 0, Fan4 6/1, Fan5 2/2, Fan6 3/3, Fan7 4/4, Fan8 7/5 and Fan9 8/6. A fan shows "----"
    ''' when the number in its slot does not match.
    ''' </summary>
    Public ReadOnly Property Fan3(ByVal m_enumSmartType As Byte) As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_ON_OFF) And m_structMainScreen.Relays(5).DeviceID.DeviceNumber = 0 Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(5).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(5).IOState)

                End Select
            Else
                Return "----"
            End If
        End Get
    End Property

    Public ReadOnly Property Fan4(ByVal m_enumSmartType As Byte) As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_ON_OFF) And m_structMainScreen.Relays(6).DeviceID.DeviceNumber = 1 Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(6).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(6).IOState)

                End Select
            Else
                Return "----"
            End If
        End Get
    End Property

    Public ReadOnly Property Fan6(ByVal m_enumSmartType As Byte) As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_ON_OFF) And m_structMainScreen.Relays(3).DeviceID.DeviceNumber = 3 Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(3).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(3).IOState)

                End Select
            Else
                Return "----"
            End If
        End Get
    End Property

    Public ReadOnly Property Fan7(ByVal m_enumSmartType As Byte) As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_ON_OFF) And m_structMainScreen.Relays(4).DeviceID.DeviceNumber = 4 Then
                Select Case m_enumSmartType
                    Case 8
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(4).IOState)

                    Case Else
                        Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(4).IOState)

                End Select
            Else
                Return "----"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Takes no smart type; applies the same group and slot rule as the other on/off fans, here
    ''' relay 7 with number 5.
    ''' </summary>
    Public ReadOnly Property Fan8 As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_ON_OFF) And m_structMainScreen.Relays(7).DeviceID.DeviceNumber = 5 Then
                Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(7).IOState)
            Else
                Return "----"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Relay slot 8 with device number 6, under the same rule as Fan8.
    ''' </summary>
    Public ReadOnly Property Fan9 As String
        Get
            If m_listRelaysMainScreeen.Contains(DevicesGroups.Exhausters_ON_OFF) And m_structMainScreen.Relays(8).DeviceID.DeviceNumber = 6 Then
                Return "SM_OFF_ON" & CInt(m_structMainScreen.Relays(8).IOState)
            Else
                Return "----"
            End If
        End Get
    End Property

#End Region

End Class
