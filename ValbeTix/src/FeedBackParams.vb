' Holds persisted application settings as serializable structures, each pairing an Initialize that
' sets defaults with a copy_exist_set that merges a previously stored instance over the current
' one. Each copy runs every field through has_valid_value, so only values it accepts overwrite
' current ones, and nested structures hand off to their own copy_exist_set. Per-transport-device
' data lives in arrays or lists indexed by the Utilities.TransportDevices value. An exception
' inside a copy is caught and logged through WriteErrorToFile, and fields copied before it keep
' their new values. Controller ID lists store IDs as decimal strings, skip duplicates and grow one
' slot at a time.
Imports DalnoMex
''' <summary>
''' Settings for one transport device; control_settings keeps one per device, and Initialize records
''' the device enum's name as text in comm_type_image_setting.
''' </summary>
<Serializable()> Public Structure controllers_image_settings
    Public control_type As Byte
    Public comm_type_image_setting As String
    Public num_of_controllers As Integer
    Public exist_controllers As ULong
    Public exist_controllers_IDs As exist_controller_ID_Number

    Public Sub Initialize(ByVal comm_type_name As Utilities.TransportDevices)
        comm_type_image_setting = comm_type_name.ToString
        exist_controllers_IDs.Initialize()
    End Sub

    ''' <summary>
    ''' Merges exist_set field by field: a field is overwritten only when has_valid_value accepts
    ''' the stored value, otherwise the current value stays. comm_type_image_setting is not copied,
    ''' so the name set by Initialize remains.
    ''' </summary>
    Public Sub copy_exist_set(ByVal exist_set As controllers_image_settings)
        Try
            If has_valid_value(exist_set.control_type) Then control_type = exist_set.control_type
            If has_valid_value(exist_set.num_of_controllers) Then num_of_controllers = exist_set.num_of_controllers
            If has_valid_value(exist_set.exist_controllers) Then exist_controllers = exist_set.exist_controllers

            ' The nested copy rebuilds the ID array from exist_set's array rather than merging
            ' into the IDs already held.
            If Not IsNothing(exist_set.exist_controllers_IDs) Then exist_controllers_IDs.copy_exist_set(exist_set.exist_controllers_IDs)

        Catch ex As Exception
            WriteErrorToFile("clsXML", "controllers_image_settings - copy_exit_set", 0, 0, ex.ToString)
        End Try
    End Sub
End Structure
<Serializable()> Public Structure control_settings
    ''' <summary>
    ''' The index equals the Utilities.TransportDevices value; Initialize uses
    ''' Utilities.image_setting_size as the upper bound, so the array holds image_setting_size + 1
    ''' entries.
    ''' </summary>
    <VBFixedArray(5)> Public search_image_settings() As controllers_image_settings

    Public Sub Initialize()
        ReDim search_image_settings(Utilities.image_setting_size)

        ' Each slot is initialized with its own index cast to the device enum, e.g. slot 2 gets
        ' the name of device value 2.
        For index As Byte = 0 To Utilities.image_setting_size
            search_image_settings(index).Initialize(CType(index, Utilities.TransportDevices))
        Next
    End Sub

    ''' <summary>
    ''' Copies one entry per device up to image_setting_size; if exist_set's array is shorter, the
    ''' index error is caught and logged, and devices already copied keep their new values.
    ''' </summary>
    Public Sub copy_exist_set(ByVal exist_set As control_settings)
        Dim index As Byte
        Try
            If exist_set.search_image_settings Is Nothing Then Exit Sub

            For index = 0 To Utilities.image_setting_size
                ' Builds the array on first use when this instance was never initialized, before
                ' any element is touched.
                If search_image_settings Is Nothing Then Initialize()
                ' Calling copy_exist_set on an array element changes that element in place,
                ' because array elements of structure type are variables, not copies.
                search_image_settings(index).copy_exist_set(exist_set.search_image_settings(index))
            Next

        Catch ex As Exception
            WriteErrorToFile("clsXML", "control_settings - copy_exit_set", 0, 0, ex.ToString)
        End Try
    End Sub
End Structure

<Serializable()> Public Structure main_screen_settings
    Public CollectResolution As COLLECT_RESULOTION
    Public CollectDir As String
    Public CollectOrNot As Boolean
    Public CollectWithTitle As Boolean
    Public cust_main_screen() As Boolean
    ''' <summary>
    ''' cust_main_screen gets one False entry per transport device, index 0 to image_setting_size.
    ''' </summary>
    Public Sub Initialize()
        ReDim cust_main_screen(image_setting_size)
        CollectResolution = COLLECT_RESULOTION.MED_RES
        CollectDir = HistoryFolder
        CollectOrNot = False
        CollectWithTitle = True
    End Sub
End Structure
<Serializable()> Public Structure GlobalSettings

    ''' <summary>
    ''' Selects which flag lists initArrays rebuilds; values run 0 to 3, and BOTH (3) rebuilds all
    ''' three lists.
    ''' </summary>
    Private Enum FlagTypes
        SwitchChange
        TempReminder
        WarningFlag
        BOTH
    End Enum
    Public Const DEFAULT_UPDATE_HISTORY_TABLES_INTERVAL_IN_MINUTES As Integer = 10

    Public TaskSleepInScanProcess As Integer
    Public ActiveSiren As Boolean
    Public languageIndex As Lang
    Public CurrentFarmName As List(Of String) 'get and set farm name in the GlobalSettings.CurrentFarmName(i)
    Public LastFarmConnected_ID As String
    Public SamePassword As Boolean
    Public VisionSetup As Boolean
    Public ApplicationVersionCompileDate As String
    Public WaitTimeToInternetDisconnect As Integer
    Public WaitTimeForApplicationShutdown As Integer
    Public SearchControllerAtApplicationStart As Boolean
    Public SiteControllersNames As SiteControllersNames
    Public PrintPass As Boolean
    Public Pass As List(Of String)
    Public CreateSensorDBMapFile As Boolean
    Public SensorDBLastMapFileVersion As String
    Public LastSiteDownloadFolder As String
    Public LastSiteUploadFolder As String
    Public DebugAcc1 As String
    Public CollectThreadSleepTime As Integer
    Public CollectManagerThreadSleepTime As Integer
    Public ControllersMetadataLocation As String
    ''' <summary>
    ''' Declared without a type, so it is an Object holding a path under the common application data
    ''' folder; Initialize and copy_exist_set use it as the fallback metadata location.
    ''' </summary>
    Public Shared DEFAULT_CONTROLLERS_METADATA_LOCATION = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Velvono\MDT"
    Public SwitchChangeFlag As ArrayList
    Public TempReminderFlag As ArrayList 'when 1 or more TempReminder is available this flag 'Temp Check Condition' var change = 0 from var change = 1 and Temp Secondary Reminder Program is Enable
    Public WarningFlag As ArrayList ' when 1 or more warning is available this flag 'Warning Check Condition' var change = 0 from var change = 1
    Public ReadSwitchChangeThreadSleepTime As Integer
    Public HistoryUpdateIntervalsInMinutes As Integer
    Public WaitTimeBetweenControllerHistoryUpdateInSec As Integer
    Public DisableBackgroundCache As Boolean
    Public FeedByQuantity As Byte 'Total Feed / Feed complete during feed status
    Public ScaleMode As Byte

    Public GlobalFolderAvailbleForWritingFiles As String


    ''' <summary>
    ''' Defaults for every setting; copy_exist_set calls this first, so any field the stored set
    ''' fails to supply keeps these values.
    ''' </summary>
    Public Sub Initialize()
        languageIndex = Lang.Hebrew

        ' Six slots, one per transport device value, read and written through FarmName.
        CurrentFarmName = New List(Of String) From {"", "", "", "", "", ""}
        ApplicationVersionCompileDate = ""
        ' Takes the history interval constant, 10.
        WaitTimeToInternetDisconnect = DEFAULT_UPDATE_HISTORY_TABLES_INTERVAL_IN_MINUTES
        WaitTimeForApplicationShutdown = 5
        SearchControllerAtApplicationStart = True
        SiteControllersNames.Initialize()
        PrintPass = False
        CreateSensorDBMapFile = True
        Pass = New List(Of String) From {""}

        ' Fills all three flag lists with 70 zeros each.
        initArrays()

        LastSiteDownloadFolder = ""
        LastSiteUploadFolder = ""
        SensorDBLastMapFileVersion = ""
        DebugAcc1 = "velvono"
        CollectThreadSleepTime = 100
        CollectManagerThreadSleepTime = 5
        ControllersMetadataLocation = DEFAULT_CONTROLLERS_METADATA_LOCATION
        ReadSwitchChangeThreadSleepTime = 50000
        HistoryUpdateIntervalsInMinutes = DEFAULT_UPDATE_HISTORY_TABLES_INTERVAL_IN_MINUTES
        WaitTimeBetweenControllerHistoryUpdateInSec = 60
        TaskSleepInScanProcess = 300000 '5 minute
        DisableBackgroundCache = True
    End Sub
    Public Sub copy_exist_set(ByVal exist_set As GlobalSettings)
        Try
            ' Resetting first means fields that exist_set cannot supply end at their defaults, not
            ' at values left over in this instance.
            Initialize()
            If has_valid_value(exist_set.ActiveSiren) Then ActiveSiren = exist_set.ActiveSiren
            If has_valid_value(exist_set.languageIndex, 0, Lang.Hebrew) Then languageIndex = exist_set.languageIndex
            If has_valid_value(exist_set.LastFarmConnected_ID) Then LastFarmConnected_ID = exist_set.LastFarmConnected_ID
            ' ArrayList is a reference type, so these lines share the stored list object with
            ' exist_set rather than copying its entries.
            If has_valid_value(exist_set.SwitchChangeFlag) Then SwitchChangeFlag = exist_set.SwitchChangeFlag
            If has_valid_value(exist_set.TempReminderFlag) Then TempReminderFlag = exist_set.TempReminderFlag
            If has_valid_value(exist_set.WarningFlag) Then WarningFlag = exist_set.WarningFlag
            If has_valid_value(exist_set.SamePassword) Then SamePassword = exist_set.SamePassword
            If has_valid_value(exist_set.VisionSetup) Then VisionSetup = exist_set.VisionSetup
            If has_valid_value(exist_set.ApplicationVersionCompileDate) Then ApplicationVersionCompileDate = exist_set.ApplicationVersionCompileDate
            If has_valid_value(exist_set.WaitTimeToInternetDisconnect, , 5) Then WaitTimeToInternetDisconnect = exist_set.WaitTimeToInternetDisconnect
            If has_valid_value(exist_set.WaitTimeForApplicationShutdown, , 5) Then WaitTimeForApplicationShutdown = exist_set.WaitTimeForApplicationShutdown

            ' Caps the shutdown wait: any value of 10 or more becomes 5, e.g. 12 becomes 5 while 9
            ' stays 9.
            If WaitTimeForApplicationShutdown >= DEFAULT_UPDATE_HISTORY_TABLES_INTERVAL_IN_MINUTES Then WaitTimeForApplicationShutdown = 5

            ' Farm names are replaced wholesale only by a non-empty stored list; a list with fewer
            ' than six names is taken as it is, so FarmName for a higher device value then throws,
            ' outside this Try.
            If exist_set.CurrentFarmName IsNot Nothing AndAlso exist_set.CurrentFarmName.Count > 0 Then
                CurrentFarmName.Clear()
                CurrentFarmName.AddRange(exist_set.CurrentFarmName.ToArray)
            End If
            If has_valid_value(exist_set.SearchControllerAtApplicationStart) Then SearchControllerAtApplicationStart = exist_set.SearchControllerAtApplicationStart
            If has_valid_value(exist_set.PrintPass) Then PrintPass = exist_set.PrintPass
            If has_valid_value(exist_set.CreateSensorDBMapFile, , CreateSensorDBMapFile) Then CreateSensorDBMapFile = exist_set.CreateSensorDBMapFile
            If has_valid_value(exist_set.LastSiteDownloadFolder, , LastSiteDownloadFolder) Then LastSiteDownloadFolder = exist_set.LastSiteDownloadFolder
            If has_valid_value(exist_set.LastSiteUploadFolder, , LastSiteUploadFolder) Then LastSiteUploadFolder = exist_set.LastSiteUploadFolder
            If has_valid_value(exist_set.SensorDBLastMapFileVersion, , SensorDBLastMapFileVersion) Then SensorDBLastMapFileVersion = exist_set.SensorDBLastMapFileVersion
            If has_valid_value(exist_set.DebugAcc1, , DebugAcc1) Then DebugAcc1 = exist_set.DebugAcc1


            If has_valid_value(exist_set.CollectThreadSleepTime, 0, 100) Then CollectThreadSleepTime = exist_set.CollectThreadSleepTime
            If has_valid_value(exist_set.ReadSwitchChangeThreadSleepTime, 0, 5000) Then ReadSwitchChangeThreadSleepTime = exist_set.ReadSwitchChangeThreadSleepTime
            If has_valid_value(exist_set.CollectManagerThreadSleepTime, 0, 5) Then CollectManagerThreadSleepTime = exist_set.CollectManagerThreadSleepTime
            If has_valid_value(exist_set.ControllersMetadataLocation, "", DEFAULT_CONTROLLERS_METADATA_LOCATION) Then ControllersMetadataLocation = exist_set.ControllersMetadataLocation
            If has_valid_value(exist_set.HistoryUpdateIntervalsInMinutes, , DEFAULT_UPDATE_HISTORY_TABLES_INTERVAL_IN_MINUTES) Then
                ' Any accepted stored interval is replaced by 10, so this field ends at the
                ' default either way; changing exist_set only alters the local ByVal copy.
                If exist_set.HistoryUpdateIntervalsInMinutes <> DEFAULT_UPDATE_HISTORY_TABLES_INTERVAL_IN_MINUTES Then exist_set.HistoryUpdateIntervalsInMinutes = DEFAULT_UPDATE_HISTORY_TABLES_INTERVAL_IN_MINUTES
                HistoryUpdateIntervalsInMinutes = exist_set.HistoryUpdateIntervalsInMinutes 'Temp Fix
            End If
            If has_valid_value(exist_set.TaskSleepInScanProcess, , 30000) Then TaskSleepInScanProcess = exist_set.TaskSleepInScanProcess

            SiteControllersNames.copy_exist_set(exist_set.SiteControllersNames)

            ' A missing flag list, or one shorter than 64 entries, is rebuilt as 70 zeros and its
            ' stored values are dropped; e.g. a stored list of 50 becomes 70 zeros, while one of
            ' 64 is kept.
            If SwitchChangeFlag Is Nothing OrElse SwitchChangeFlag.Count < 64 Then
                initArrays(FlagTypes.SwitchChange)
            End If


            If TempReminderFlag Is Nothing OrElse TempReminderFlag.Count < 64 Then
                initArrays(FlagTypes.TempReminder)
            End If

            If WarningFlag Is Nothing OrElse WarningFlag.Count < 64 Then
                initArrays(FlagTypes.WarningFlag)
            End If


            If has_valid_value(exist_set.DisableBackgroundCache, , False) Then DisableBackgroundCache = exist_set.DisableBackgroundCache
            If has_valid_value(exist_set.WaitTimeBetweenControllerHistoryUpdateInSec, , 60) Then WaitTimeBetweenControllerHistoryUpdateInSec = exist_set.WaitTimeBetweenControllerHistoryUpdateInSec
        Catch ex As Exception
            WriteErrorToFile("clsXML", "GlobalSettings - copy_exit_set", 0, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds fresh lists of 70 zero entries; the flag argument picks which lists, defaulting to
    ''' all three.
    ''' </summary>
    Private Sub initArrays(Optional ByVal flag As FlagTypes = FlagTypes.BOTH)
        If flag = FlagTypes.SwitchChange OrElse flag = FlagTypes.BOTH Then
            SwitchChangeFlag = New ArrayList()
            For i = 1 To 70
                SwitchChangeFlag.Add(0)
            Next
        End If

        If flag = FlagTypes.TempReminder OrElse flag = FlagTypes.BOTH Then
            TempReminderFlag = New ArrayList()
            For i = 1 To 70
                TempReminderFlag.Add(0)
            Next
        End If

        ' The >= test matches both WarningFlag (2) and BOTH (3).
        If flag >= FlagTypes.WarningFlag Then
            WarningFlag = New ArrayList()
            For i = 1 To 70
                WarningFlag.Add(0)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Default property, so settings(device) reads or writes the farm name at that device's index
    ''' in CurrentFarmName; it has no declared type, so values pass as Object.
    ''' </summary>
    Default Public Property FarmName(ConnType As Utilities.TransportDevices)
        Get
            Return CurrentFarmName(ConnType)
        End Get
        Set(value)
            ' Writes only when the name differs from the current one.
            If CurrentFarmName(ConnType) <> value Then CurrentFarmName(ConnType) = value
        End Set
    End Property


    ''' <summary>
    ''' Controller IDs are 1-based while ControllersNames is 0-based, so ID 1 maps to index 0. IDs
    ''' below 1 read as "" and are ignored on write, as is an empty name.
    ''' </summary>
    Public Property ControllerName(ByVal ConnType As Utilities.TransportDevices, ByVal ControllerID As Integer) As String
        Get
            If ControllerID < 1 Then
                Return ""
            Else
                Return SiteControllersNames.ControllersNames(ControllerID - 1)
            End If
        End Get
        Set(value As String)
            If ControllerID >= 1 AndAlso value <> "" Then
                SiteControllersNames.ControllersNames(ControllerID - 1) = value
            End If
        End Set
    End Property
End Structure
''' <summary>
''' IDs are kept as decimal strings; an empty slot holds "" or Nothing, and VB string comparison
''' treats both as empty.
''' </summary>
Public Structure lost_controller_ID_Number
    Public lost_controller_IDs() As String

    ''' <summary>
    ''' Leaves one empty slot; Add needs the array to exist, so Initialize or copy_exist_set must
    ''' run before it.
    ''' </summary>
    Public Sub Initialize()
        ReDim lost_controller_IDs(0)
        lost_controller_IDs(0) = ""
    End Sub
    Public Sub Add(ByVal id_number As Byte)
        Dim last_index As Short
        Dim index As Short

        ' SearchedValue holds the ID as text, e.g. 12 becomes "12", and must be set before
        ' FindItemInArray runs over the elements; a match makes Add a no-op.
        SearchedValue = CStr(id_number)
        If Array.Exists(Of String)(lost_controller_IDs, AddressOf FindItemInArray) Then Exit Sub

        last_index = lost_controller_IDs.Length - 1
        For index = 0 To last_index
            If lost_controller_IDs(index) <> "" Then
                Continue For
            End If

            ' The ID fills the first empty slot. Once no slot is empty, the array grows by one
            ' below to hold the new ID.
            lost_controller_IDs(index) = id_number
            Exit Sub
        Next

        ' ReDim Preserve with the old length as the new upper bound grows the array by one, e.g.
        ' {"3", "5"} plus 9 becomes {"3", "5", "9"}.
        ReDim Preserve lost_controller_IDs(lost_controller_IDs.Length)
        lost_controller_IDs(lost_controller_IDs.Length - 1) = id_number
    End Sub

    Public Sub Clear()
        Initialize()
    End Sub

    Public Sub copy_exist_set(ByVal exist_set As lost_controller_ID_Number)
        Dim last_index As Integer
        Dim index As Integer
        Try

            ' Starts over with one Nothing slot, which Add treats as empty, so the result never
            ' merges with the IDs held before.
            ReDim lost_controller_IDs(0)
            If exist_set.lost_controller_IDs Is Nothing Then Exit Sub

            last_index = exist_set.lost_controller_IDs.Length - 1
            For index = 0 To last_index
                ' Grows the copy one slot per source entry, so it ends the same length as the
                ' source; entries has_valid_value rejects stay Nothing. An empty source array
                ' leaves the single Nothing slot.
                ReDim Preserve lost_controller_IDs(index)
                If has_valid_value(exist_set.lost_controller_IDs(index)) Then lost_controller_IDs(index) = exist_set.lost_controller_IDs(index)
            Next
        Catch ex As Exception
            WriteErrorToFile("clsXML", "lost_controller_ID_Number - copy_exit_set", 0, 0, ex.ToString)
        End Try
    End Sub

End Structure
Public Structure exist_controller_ID_Number
    Public exist_controller_IDs() As String

    Public Sub Initialize()
        ReDim exist_controller_IDs(0)
        exist_controller_IDs(0) = ""
    End Sub

    ''' <summary>
    ''' Only slot 0 is reused when empty; otherwise duplicates are skipped and new IDs are appended,
    ''' e.g. {""} becomes {"3"}, then {"3", "5"}, and adding 3 again changes nothing.
    ''' </summary>
    Public Sub Add(ByVal id_number As Byte)
        SearchedValue = CStr(id_number)
        ' Reading slot 0 needs an initialized array; a Nothing array raises an exception here.
        If exist_controller_IDs(0) <> "" Then
            If Array.Exists(Of String)(exist_controller_IDs, AddressOf FindItemInArray) Then Exit Sub
        Else
            exist_controller_IDs(0) = id_number
            Exit Sub
        End If

        ReDim Preserve exist_controller_IDs(exist_controller_IDs.Length)
        exist_controller_IDs(exist_controller_IDs.Length - 1) = id_number
    End Sub

    Public Sub Clear()
        Initialize()
    End Sub

    Public Sub copy_exist_set(ByVal exist_set As exist_controller_ID_Number)
        Dim last_index As Integer
        Dim index As Integer
        Try

            ' Same rebuild as the lost-ID copy: one slot per source entry, rejected entries left
            ' Nothing.
            ReDim exist_controller_IDs(0)
            If exist_set.exist_controller_IDs Is Nothing Then Exit Sub

            last_index = exist_set.exist_controller_IDs.Length - 1
            For index = 0 To last_index
                ReDim Preserve exist_controller_IDs(index)
                If has_valid_value(exist_set.exist_controller_IDs(index)) Then exist_controller_IDs(index) = exist_set.exist_controller_IDs(index)
            Next
        Catch ex As Exception
            WriteErrorToFile("clsXML", "exist_controller_ID_Number - copy_exit_set", 0, 0, ex.ToString)
        End Try
    End Sub
End Structure
<Serializable()> Public Structure MainScreen_Parameters
    Public main_screen_reafresh_time As Integer
    Public HideUnUsedCollumn As Boolean
    Public Sub Initialize()
        Me.main_screen_reafresh_time = 500
        HideUnUsedCollumn = False
    End Sub

    Public Sub copy_exist_set(ByVal exist_set As MainScreen_Parameters)
        Try
            ' A stored refresh time below 500 is raised to 500, e.g. 300 becomes 500 while 800 is
            ' kept; 500 is also the Initialize default.
            If has_valid_value(exist_set.main_screen_reafresh_time, , 500) Then
                If exist_set.main_screen_reafresh_time < 500 Then
                    Me.main_screen_reafresh_time = 500
                Else
                    main_screen_reafresh_time = exist_set.main_screen_reafresh_time
                End If
            End If
            If has_valid_value(exist_set.HideUnUsedCollumn) Then HideUnUsedCollumn = exist_set.HideUnUsedCollumn
        Catch ex As Exception
            WriteErrorToFile("clsXML", "MainScreen_Parameters - copy_exit_set", 0, 0, ex.ToString)
        End Try
    End Sub
End Structure
