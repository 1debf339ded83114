' Decodes the controller's fast main-screen status block into daily figures, pressures, flags and
' a list of output-device states, and formats them as display strings. CopyData walks conv_buf
' from offset 1 with one shared index: ReadStatusAndInfoData reads the fixed fields first, then
' ReadRelaysPart reads the device records that follow. Device records are parsed only while the
' signature byte read from the controller matches the stored reference. Otherwise the previous
' list is kept and the mismatch is logged. A helper list holds the last good device list, so a
' parsing failure restores it. SignaturesHasChanged and AlarmFlagHasChange update their references
' when read, so each change is reported once.
Option Explicit On
Imports DalnoMex
Imports DevicesGroupsManager


Public Class FastMainScreen
    Inherits DashBoard

#Region "Variables and Properties Definition"
    'Daily data
    Private m_intDailyFeed As Single
    ''' <summary>
    ''' Raw controller value; DailyWater divides it by 10, passes it through RoundNumber and drops
    ''' any fraction, so a raw 1234 becomes about 123.
    ''' </summary>
    Private m_intDailyWater As Single
    ''' <summary>
    ''' Raw value that AvrageWeight divides by 1000 before WeightToViewNoFormat, so a raw 2500 is
    ''' passed on as 2.5.
    ''' </summary>
    Private m_intAverageWeight As Single
    ''' <summary>
    ''' Raw pressure that StaticPressure divides by 100 before PressureToView, so a raw 25 becomes
    ''' 0.25.
    ''' </summary>
    Private m_intPressure As Short
    Private m_intTargetPressure As Short
    ''' <summary>
    ''' DOS-format time stamp; ReadStatusAndInfoData turns it into m_strTimeStatusBar, and Time
    ''' converts it again on each read.
    ''' </summary>
    Private m_intTime As Short
    Private m_intCycleTime As Short
    Private m_intNumberOfWeights As Short
    Private m_intAverageTemperature As Short
    Private m_intTunnelTemperature As Short

    ''' <summary>
    ''' Cycle state code: 1 is shown as on with the cycle time, 2 as off with the cycle time, and
    ''' any other value as on without a time.
    ''' </summary>
    Private m_intCycle As Byte

    ''' <summary>
    ''' A Byte, not a Boolean: the signature value read from the controller, compared against
    ''' m_intSignatureReference.
    ''' </summary>
    Private m_boolSignatureHasChanged As Byte

    Private m_intWodPressure As Integer

    ''' <summary>
    ''' Alarm byte from the controller (or from AlarmFlag), compared against m_intAlarmReference by
    ''' AlarmFlagHasChange.
    ''' </summary>
    Private m_intAlarmFlag As Byte
    Private m_intCurrentLevelCFM As Single
    Private m_intFeedConsumptionRate As Integer
    Private m_intCFMPercentage As Integer
    Private m_boolIsControllerLocked As Boolean

    Private m_intSwitchChangeFlag As Byte
    Private m_intTempReminderFlag As Byte
    ''' <summary>
    ''' Signature reference; 0 means it is not yet set, and the first CopyData adopts whatever the
    ''' controller sent.
    ''' </summary>
    Protected m_intSignatureReference As Integer = 0
    ''' <summary>
    ''' Current device list, cleared and rebuilt by each ReadRelaysPart call and read by
    ''' DeviceValue.
    ''' </summary>
    Private m_listObjDevicesValues As New List(Of cDeviceValue)
    ''' <summary>
    ''' Last good device list; CopyData copies it back into m_listObjDevicesValues when a read
    ''' fails.
    ''' </summary>
    Private m_listObjDevicesValuesHelper As New List(Of cDeviceValue)
    ''' <summary>
    ''' Analog output group names whose connected counts ReadRelaysPart adds up to know how many
    ''' device records to parse.
    ''' </summary>
    Private m_listRelevantAnalogOutputDevicesForFastMainScreen As New List(Of String)

    ' Relevant list of Devices that take part of the fast main screen
    Private m_boolIsSiren As Boolean = False
    ''' <summary>
    ''' Last caught exception; CopyData's Finally uses it to decide between saving and restoring the
    ''' device list, then resets it.
    ''' </summary>
    Protected m_StringExc As Exception = Nothing
    ''' <summary>
    ''' New Integer gives 0, so any nonzero alarm flag is reported as a change on the first
    ''' AlarmFlagHasChange read.
    ''' </summary>
    Private m_intAlarmReference As New Integer

#Region "Properties"

    ''' <summary>
    ''' The four per-sex weight fields are only filled from version 2 tables; with older tables they
    ''' keep their previous values.
    ''' </summary>
    Private m_FemalesAverageWeight As Single
    Private m_MalesAverageWeight As Single
    Private m_FemalesNoOfWeights As Short
    Private m_MalesNoOfWeights As Short
    Private m_WaterFeedRate As UInt32
    Private m_totalDailyMaleMortality As Integer
    Private m_totalDailyFemaleMortality As Integer
    Private m_totalDailyMaleCult As Integer
    Private m_totalDailyFemaleCult As Integer
    Private m_totalDailyMaleMoved As Integer
    Private m_totalDailyFemaleMoved As Integer
    Private m_separateMaleFemale As Byte

#End Region

    Public Property IsSiren() As Boolean
        Get
            Return m_boolIsSiren
        End Get
        Set(ByVal value As Boolean)
            m_boolIsSiren = value
        End Set
    End Property

#End Region

#Region "Functions"
    Public Sub New()
        ' Each name added below costs as many device records per read as
        ' GetFastMainScreenDeviceConnected reports for it.
        m_intTableCommandID = 277

        'Add to list all relevant Analog devices for the fast main screen
        m_listRelevantAnalogOutputDevicesForFastMainScreen.Add("InletOpen")
        m_listRelevantAnalogOutputDevicesForFastMainScreen.Add("TunnelOpen")
        m_listRelevantAnalogOutputDevicesForFastMainScreen.Add("CurtainOpen")
        m_listRelevantAnalogOutputDevicesForFastMainScreen.Add("ZoneInletOpen")
        m_listRelevantAnalogOutputDevicesForFastMainScreen.Add("AtticOpen")
    End Sub

    ''' <summary>
    ''' Read all RELAYS data
    ''' </summary>
    ''' <param name="index">Index in the data array</param>
    Friend Sub ReadRelaysPart(ByRef index As Integer)
        Dim objDeviceStatus As New ControllerDevicesStatus
        Dim objDeviceValue As cDeviceValue
        Dim strDeviceNumberShow As String

        Dim shtAcurualLength As Short = m_objDevicesGroupsManager.TotalOutputDevicesConnectedForDisplay
        Dim intCounterSum As Integer = 0
        Try
            ' Clearing first means a failure partway through leaves a partial list; CopyData then
            ' restores the helper copy because m_StringExc is set.
            m_listObjDevicesValues.Clear()
            If m_objDevicesGroupsManager.IsDeviceConnected("RDT5", TypeOfIO.eOutput) Then
                shtAcurualLength -= 1
            End If

            'Add the amount for Analog Output Devices defines required for the speicifc screen
            Dim intDeviceConnected As Integer = 0
            ' The record count is the sum over the listed names, e.g. 2 connected inlets plus 1
            ' tunnel gives 3 records; if it differs from what the controller sent, index drifts
            ' into the wrong bytes.
            For intIndexDevice As Integer = 0 To m_listRelevantAnalogOutputDevicesForFastMainScreen.Count - 1
                intDeviceConnected = m_objDevicesGroupsManager.GetFastMainScreenDeviceConnected(m_listRelevantAnalogOutputDevicesForFastMainScreen(intIndexDevice), TypeOfIO.eOutput)
                intCounterSum = intCounterSum + intDeviceConnected
            Next

            For intIndex As Integer = 0 To intCounterSum - 1
                objDeviceStatus = New ControllerDevicesStatus()
                ' Each record is a DeviceID followed by a Status, read in that order through the
                ' shared index.
                Utilities.ElementConverterA(conv_buf, objDeviceStatus.DeviceID, DataDirection.eReadFromLocalBuffer, index)
                Utilities.ElementConverterA(conv_buf, objDeviceStatus.Status, DataDirection.eReadFromLocalBuffer, index)
                Try
                    ' The group key name is passed as both name arguments of cDeviceValue and is
                    ' what DeviceValue matches on.
                    strDeviceNumberShow = m_objDevicesGroupsManager.GroupKeyName(CUInt(objDeviceStatus.DeviceID))
                    m_objDevicesGroupsManager.GroupIDByDeviceID(CUInt(objDeviceStatus.DeviceID))
                    m_objDevicesGroupsManager.DeviceNumber(objDeviceStatus.DeviceID)

                    'get card type to retrieve the ntc temp of analog devices
                    Dim cardType As CARD_KIND = m_objDevicesGroupsManager.GetDeviceCardType(CUInt(objDeviceStatus.DeviceID))

                    ' The on and off language keys go with the raw status, so the text is built
                    ' inside cDeviceValue.
                    objDeviceValue = New cDeviceValue(strDeviceNumberShow, strDeviceNumberShow, objDeviceStatus.DeviceID, objDeviceStatus.Status,
                            Nothing, cardType, "LangKey_On", "LangKey_Off", m_objValueConverterFunc)

                    m_listObjDevicesValues.Add(objDeviceValue)
                Catch ex As Exception
                    ' One bad record stops the loop; the records already added stay only until
                    ' CopyData restores the helper list.
                    m_StringExc = ex
                    Utilities.WriteErrorToFile("FastMainScreen", "ReadRelaysPart", CByte(m_intControllerID), 0, "Failed To Parse the Follow Output Device ID:" & objDeviceStatus.DeviceID, 0, False, "")
                    Exit For
                End Try
            Next
        Catch ex As Exception
            m_StringExc = ex
            Utilities.WriteErrorToFile("FastMainScreen", "ReadRelaysPart", CByte(m_intControllerID), 0, "Error In Reading Relays Part:" & objDeviceStatus.DeviceID, 0, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Read all relevant data For the Fast Main Screen 
    ''' </summary>
    ''' <param name="index">Index in the data array</param>
    Protected Sub ReadStatusAndInfoData(ByRef index As Integer, table_version As TableVersion)
        ' The read order must match the controller's block exactly: each call advances index by
        ' the size of the field's type, so changing one field's type shifts every later read.
        Utilities.ElementConverterA(conv_buf, m_intDailyFeed, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intDailyWater, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intAverageWeight, DataDirection.eReadFromLocalBuffer, index)

        Utilities.ElementConverterA(conv_buf, m_intWodPressure, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intFeedConsumptionRate, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intCFMPercentage, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intCycleTime, DataDirection.eReadFromLocalBuffer, index)

        Utilities.ElementConverterA(conv_buf, m_intPressure, DataDirection.eReadFromLocalBuffer, index) 'Preassure
        Utilities.ElementConverterA(conv_buf, m_intTime, DataDirection.eReadFromLocalBuffer, index) 'Time
        Utilities.ElementConverterA(conv_buf, m_intNumberOfWeights, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intAverageTemperature, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intTunnelTemperature, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intCycle, DataDirection.eReadFromLocalBuffer, index) 'Cycle

        Utilities.ElementConverterA(conv_buf, m_boolSignatureHasChanged, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intAlarmFlag, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_boolIsControllerLocked, DataDirection.eReadFromLocalBuffer, index)

        ' Version 2 and later tables insert four per-sex weight fields between the lock flag and
        ' the switch flag; older tables go straight to the switch flag.
        If table_version >= TableVersion.eVersion2 Then
            Utilities.ElementConverterA(conv_buf, m_FemalesAverageWeight, DataDirection.eReadFromLocalBuffer, index)
            Utilities.ElementConverterA(conv_buf, m_MalesAverageWeight, DataDirection.eReadFromLocalBuffer, index)
            Utilities.ElementConverterA(conv_buf, m_FemalesNoOfWeights, DataDirection.eReadFromLocalBuffer, index)
            Utilities.ElementConverterA(conv_buf, m_MalesNoOfWeights, DataDirection.eReadFromLocalBuffer, index)
        End If

        ' Read after the optional part, so its offset depends on the table version.
        Utilities.ElementConverterA(conv_buf, m_intSwitchChangeFlag, DataDirection.eReadFromLocalBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_intTempReminderFlag, DataDirection.eReadFromLocalBuffer, index)

        'Convert DOS Time stamp to string time
        m_strTimeStatusBar = CStr(Utilities.FromDosTimeFormatToTime(m_intTime, CType(1, Date_Part)))
    End Sub

    ''' <summary>
    ''' Reads the fast status block; True when the controller answered without error.
    ''' </summary>
    Public Function ReadFastMainScreen(ByVal Primary As Byte) As Boolean
        Return ReadMainScreen(Primary) = 0
    End Function

    ''' <summary>
    ''' Copies the data read from controller to the data class 
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Reading starts at offset 1, so byte 0 of conv_buf is skipped; data_direction is not
        ' used.
        Dim index As Integer = 1
        ' This call is outside the Try, so an exception from it leaves CopyData without running
        ' the Finally below.
        ReadStatusAndInfoData(index, m_enumTableVersion)

        Try
            ' On the first call the reference takes the controller's value. If that value is 0,
            ' the reference is adopted again on each call until a nonzero value arrives.
            If m_intSignatureReference = 0 Then
                m_intSignatureReference = m_boolSignatureHasChanged
                Utilities.WriteLoggerFile("FastMainScreen", "CopyData", CByte(m_intControllerID), 0, String.Format("Start Signature With Value: {0}", m_intSignatureReference))
            End If
            ' On a mismatch the device records are not parsed and the list keeps its last
            ' contents; once SignaturesHasChanged syncs the reference, the next CopyData parses
            ' again.
            If m_intSignatureReference = m_boolSignatureHasChanged Then
                ReadRelaysPart(index)
            Else
                Utilities.WriteLoggerFile("FastMainScreen", "CopyData", CByte(m_intControllerID), 0, String.Format("Read New Signature Value: Current Value:{0} New Value read:{1}", m_intSignatureReference, m_boolSignatureHasChanged))
            End If
        Catch ex As Exception
            m_StringExc = ex
            Utilities.WriteErrorToFile("FastMainScreen", "ReadDeviceData", 0, 0, ex.Message, 0, False, "")
        Finally
            ' m_StringExc may also have been set inside ReadRelaysPart, whose own catches do not
            ' rethrow.
            If m_StringExc Is Nothing Then
                'Saving into helper the information
                If m_listObjDevicesValues.Count <> 0 Then
                    m_listObjDevicesValuesHelper.Clear()
                    Dim arrDevice As cDeviceValue() = m_listObjDevicesValues.ToArray
                    ' ToArray then ToList builds a separate list object, so the next Clear of the
                    ' current list does not empty the helper. An empty read leaves the helper
                    ' untouched.
                    m_listObjDevicesValuesHelper = arrDevice.ToList
                End If
            Else
                'Read info fault, coping from helper
                m_listObjDevicesValues.Clear()
                ' Restores a separate copy, so later changes to the current list do not alter the
                ' helper.
                Dim arrDevice As cDeviceValue() = m_listObjDevicesValuesHelper.ToArray
                m_listObjDevicesValues = arrDevice.ToList
                ' Reset so the next CopyData starts without a stale fault.
                m_StringExc = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Default property; DeviceNumber is 1-based, while stored numbers are 0-based, so
    ''' DeviceValue("X", 2) looks for stored number 1. An empty string comes back when the list is
    ''' empty, the group is absent or that number is absent.
    ''' </summary>
    Default Public ReadOnly Property DeviceValue(DeviceGroupName As String, Optional DeviceNumber As Short = 1) As String
        Get
            If m_listObjDevicesValues.Count = 0 Then Return ""
            If m_listObjDevicesValues.FirstOrDefault(Function(x) x.DeviceGroupName = DeviceGroupName) Is Nothing Then Return ""
            If m_listObjDevicesValues.FirstOrDefault(Function(x) x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber - 1) Is Nothing Then Return ""

            'New Output Devices
            Return m_listObjDevicesValues.FirstOrDefault(Function(x) x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber - 1).Value
        End Get
    End Property

    Public ReadOnly Property CurrentLevelCFM() As Single
        Get
            Return CapacityToView(m_intCurrentLevelCFM)
        End Get
    End Property

    Public ReadOnly Property CFMPercentage() As Integer
        Get
            Return m_intCFMPercentage
        End Get
    End Property

    Public ReadOnly Property FeedConsumptionRate() As Integer
        Get
            Return m_intFeedConsumptionRate
        End Get
    End Property

    Public ReadOnly Property Cycle() As String
        Get
            ' Code 1 gives the first LANG_KEY_ON_OFF entry and code 2 the second, each followed by
            ' ": " and the cycle time; any other code gives the first entry alone.
            If m_intCycle = 1 Then Return Utilities.LANG_KEY_ON_OFF(0) & ": " & CStr(m_intCycleTime)  'Cycle is ON
            If m_intCycle = 2 Then Return Utilities.LANG_KEY_ON_OFF(1) & ": " & CStr(m_intCycleTime) 'Cycle is OFF
            Return Utilities.LANG_KEY_ON_OFF(0)   'Cycle is ON
        End Get
    End Property

    Public ReadOnly Property CycleStatus() As String
        Get
            ' Same mapping as Cycle, without the cycle time.
            If m_intCycle = 1 Then Return Utilities.LANG_KEY_ON_OFF(0)  'Cycle is ON
            If m_intCycle = 2 Then Return Utilities.LANG_KEY_ON_OFF(1) 'Cycle is OFF
            Return Utilities.LANG_KEY_ON_OFF(0)   'Cycle is ON
        End Get
    End Property

    Public ReadOnly Property CycleTime() As String
        Get
            Return CStr(m_intCycleTime)
        End Get
    End Property

    Public ReadOnly Property AvrageTemperature() As String
        Get
            Return TempToView_Int(m_intAverageTemperature)
        End Get
    End Property

    Public ReadOnly Property TunnelTemperature() As String
        Get
            Return TempToView_Int(m_intTunnelTemperature)
        End Get
    End Property

    Public ReadOnly Property DailyWater() As String
        Get
            Return CStr(Fix(RoundNumber(m_intDailyWater / 10)))
        End Get
    End Property

    Public ReadOnly Property DailyFeed() As String
        Get
            ' Divided by 10 and converted by WeightToViewNoFormat before rounding and truncation,
            ' so a raw 1234 is converted as 123.4.
            Return CStr(Fix(RoundNumber(WeightToViewNoFormat(m_intDailyFeed / 10))))
        End Get
    End Property

    Public ReadOnly Property AvrageWeight() As String
        Get
            ' A raw 2500 is passed as 2.5 to WeightToViewNoFormat.
            Return WeightToViewNoFormat(m_intAverageWeight / 1000)
        End Get
    End Property

    Public ReadOnly Property NumberOfWeights() As String
        Get
            Return CStr(m_intNumberOfWeights)
        End Get
    End Property

    Public ReadOnly Property Time() As String
        Get
            ' Uses the one-argument FromDosTimeFormatToTime, unlike the status-bar string, which
            ' passes Date_Part 1.
            Return CStr(Utilities.FromDosTimeFormatToTime(m_intTime))
        End Get
    End Property

    Public Property TimeStatusBar() As String
        Get
            Return m_strTimeStatusBar
        End Get
        Set(ByVal value As String)
            m_strTimeStatusBar = value
        End Set
    End Property

    Public ReadOnly Property Hour() As String
        Get
            ' In Visual Basic, comparing a string to Nothing is also true for an empty string, so
            ' both return String.Empty.
            If m_strTimeStatusBar = Nothing Then Return String.Empty
            ' "14:35" gives "14"; a string without a colon is returned whole.
            Return m_strTimeStatusBar.Split(CChar(":"))(0)
        End Get
    End Property

    Public ReadOnly Property Minute() As String
        Get
            If m_strTimeStatusBar = Nothing Then Return String.Empty
            ' Only exactly two parts give a minute; "14:35:10" returns an empty string.
            If m_strTimeStatusBar.Split(CChar(":")).Length() = 2 Then Return m_strTimeStatusBar.Split(CChar(":"))(1)
            Return ""
        End Get
    End Property

    Public ReadOnly Property StaticPressure(ByVal PressureCardFailed As Boolean, ByVal ZeroPressure As Single, ByVal FailString As String) As String
        Get
            ' The failure string takes precedence over the pressure-unit check.
            If PressureCardFailed Then
                Return FailString
            End If

            ' With no pressure unit set, a placeholder is shown instead of a converted value.
            If _PressureUnit = PressureUnits.eNone Then
                Return "- - -"
            Else
                Return PressureToView(m_intPressure / 100)
            End If
        End Get
    End Property

    Public ReadOnly Property TargetPressureAsString() As String
        Get
            If _PressureUnit = PressureUnits.eNone Then
                Return "- - -"
            Else
                ' Converts through Target_Pressure, which divides the raw value by 100.
                Return CStr(Target_Pressure)
            End If
        End Get
    End Property

    Public ReadOnly Property Target_Pressure() As Object
        Get
            Return PressureToView((m_intTargetPressure / 100))
        End Get
    End Property

    Public ReadOnly Property Wod_Pressure() As Object
        Get
            ' Passed to PressureToView as read, without the division by 100 used for static and
            ' target pressure.
            Return PressureToView(m_intWodPressure)
        End Get
    End Property

    Public ReadOnly Property RNBLSignature() As Byte
        Get
            ' The reference always comes from a Byte field, so it fits in a Byte.
            Return CByte(m_intSignatureReference)
        End Get
    End Property

    Public ReadOnly Property ControllerReadSignature() As Byte
        Get
            Return m_boolSignatureHasChanged
        End Get
    End Property

    Public ReadOnly Property SignaturesHasChanged() As Boolean
        Get
            ' Reading this property syncs the reference: the first read after a change returns
            ' True, later reads return False, and CopyData parses device records again.
            If (m_intSignatureReference <> m_boolSignatureHasChanged) Then
                m_intSignatureReference = m_boolSignatureHasChanged
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Return True if Dashboard value is different from the Controller value
    ''' </summary>
    Public ReadOnly Property AlarmFlagHasChange() As Boolean
        Get
            ' Same read-and-sync pattern as SignaturesHasChanged, so each alarm flag change is
            ' reported once.
            If m_intAlarmFlag <> m_intAlarmReference Then
                m_intAlarmReference = m_intAlarmFlag
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property SwitchChangeFlag() As Integer
        Get
            Return m_intSwitchChangeFlag
        End Get
    End Property

    Public ReadOnly Property IsControllerLocked() As Boolean
        Get
            Return m_boolIsControllerLocked
        End Get
    End Property

    Public ReadOnly Property TempReminderFlag() As Integer
        Get
            Return m_intTempReminderFlag
        End Get
    End Property

    Public WriteOnly Property AlarmFlag() As Boolean
        Set(ByVal value As Boolean)
            ' Visual Basic converts True to 255 and False to 0 here, and either value is later
            ' compared in AlarmFlagHasChange.
            m_intAlarmFlag = CByte(value)
        End Set
    End Property

    Public ReadOnly Property FemalesAverageWeight() As String
        Get
            ' Same scaling as AvrageWeight: a raw 2500 is passed as 2.5.
            Return WeightToViewNoFormat(m_FemalesAverageWeight / 1000)
        End Get
    End Property

    Public ReadOnly Property MalesAverageWeight() As String
        Get
            Return WeightToViewNoFormat(m_MalesAverageWeight / 1000)
        End Get
    End Property

    Public ReadOnly Property FemalesNoOfWeights() As Byte
        Get
            ' Narrows the Short count to a Byte, so the count must stay within 0 to 255.
            Return CByte(m_FemalesNoOfWeights)
        End Get
    End Property

    Public ReadOnly Property MalesNoOfWeights() As Byte
        Get
            Return CByte(m_MalesNoOfWeights)
        End Get
    End Property
#End Region

End Class
