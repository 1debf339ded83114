' Plain data holders for controller, house, menu, page, alarm, unit and configuration state, with
' very little behaviour of their own. The methods fall into two groups: copy constructors and
' Clone, which build new containers so an edited copy does not change its source, and Update,
' Reset and SetToDefault routines, which put an object into a known state. clsMenuItem.Clone sits
' at the top of the copy chain. It calls the clsPage copy constructor for its page and for each
' set-point page, each of those calls the clsPageContentItem copy constructor for every element,
' and Clone recurses into its submenus. clsControllerLayout only groups a house status, controller
' info and menu that were built elsewhere.
Imports DalnoMex
Imports Communication

''' <summary>
''' Date and time split into six integer fields; a default instance has every field 0.
''' </summary>
Public Structure structDT
    Public Year As Integer
    Public Month As Integer
    Public Day As Integer
    Public Hour As Integer
    Public Minute As Integer
    Public Seconds As Integer

    ''' <summary>
    ''' Compares all six fields one by one. A Nothing argument is compared as a default structDT, so
    ''' an all-zero value equals Nothing. An argument that is not a structDT makes CType throw
    ''' InvalidCastException instead of returning False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim objOtherDt As structDT = If(obj Is Nothing, New structDT, CType(obj, structDT))
        If Me.Year = objOtherDt.Year AndAlso Me.Month = objOtherDt.Month AndAlso Me.Day = objOtherDt.Day AndAlso Me.Hour = objOtherDt.Hour AndAlso Me.Minute = objOtherDt.Minute AndAlso Me.Seconds = objOtherDt.Seconds Then
            Return True
        Else
            Return False
        End If
    End Function
End Structure

''' <summary>
''' The constructor runs SetToDefault, so a new notification is an NT_Message with ErrNONE and empty
''' text; calling SetToDefault again puts a used object back into that state.
''' </summary>
Public Class clsSystemNotification
    Public Property NotificationType As eNotificationType
    Public Property ErrCode As eSystemError
    Public Property NotificationMessage As String


    Public Sub New()
        SetToDefault()
    End Sub

    Public Sub SetToDefault()
        Me.NotificationType = eNotificationType.NT_Message
        Me.ErrCode = eSystemError.ErrNONE
        Me.NotificationMessage = String.Empty
    End Sub

End Class

''' <summary>
''' Alarm text with two structDT timestamps and an active flag; the fields have no initializers.
''' </summary>
Public Class AlarmData
    Public m_strAlarmMsg As String
    Public m_objAlarmDT As structDT
    Public m_objControllerDT As structDT
    Public IsActive As Boolean
End Class


''' <summary>
''' Result of probing one house number. The constructor calls the five-argument Update with an empty
''' type and -1 for every version, so a new object reads as not found, with versions -1 and all unit
''' strings Nothing until a unit overload runs.
''' </summary>
Public Class clsScanedHouse
    Public Property HouseNumber As Integer
    Public Property HouseFound As Boolean
    Public Property ControllerType As String
    Public Property ControllerMajorVersion As Integer
    Public Property ControllerMinorVersion As Integer
    Public Property ControllerRevisionVersion As Integer
    Public Property MemoryVersion As Integer
    Public Property TemperatureUnit As String
    Public Property PressureUnit As String
    Public Property LengthUnit As String
    Public Property CapcityUnit As String
    Public Property WeightUnit As String
    Public Property VolumeUnit As String

    Public Sub New(ByVal HouseNumber As Integer)
        Me.HouseNumber = HouseNumber
        Update(String.Empty, -1, -1, -1, -1)
    End Sub

    ''' <summary>
    ''' Sets identity and versions only and leaves the unit strings untouched. HouseFound comes from
    ''' the type string: empty or Nothing gives False, because VB string comparison treats Nothing
    ''' as empty, and any other text gives True. For example, a type of "X" with versions 2, 1, 0
    ''' marks the house found. IIf returns Object, so the Boolean relies on implicit conversion.
    ''' </summary>
    Public Sub Update(ByVal HouseControllerType As String, ByVal ControllerMajor As Integer, ByVal ControllerMinor As Integer, ByVal ControllerRevision As Integer, ByVal ControllerMemoryVersion As Integer)
        Me.HouseFound = IIf(HouseControllerType = String.Empty, False, True)
        Me.ControllerType = HouseControllerType
        Me.ControllerMajorVersion = ControllerMajor
        Me.ControllerMinorVersion = ControllerMinor
        Me.ControllerRevisionVersion = ControllerRevision
        Me.MemoryVersion = ControllerMemoryVersion
    End Sub

    ''' <summary>
    ''' Applies the same identity and version logic as the five-argument overload, then stores all
    ''' six unit strings.
    ''' </summary>
    Public Sub Update(ByVal HouseControllerType As String, ByVal ControllerMajor As Integer, ByVal ControllerMinor As Integer, ByVal ControllerRevision As Integer, ByVal ControllerMemoryVersion As Integer, strTemperatureUnit As String, strPressureUnit As String, strLengthUnit As String, strCapcityUnit As String, strWeightUnit As String, strVolumeUnit As String)
        Me.HouseFound = IIf(HouseControllerType = String.Empty, False, True)
        Me.ControllerType = HouseControllerType
        Me.ControllerMajorVersion = ControllerMajor
        Me.ControllerMinorVersion = ControllerMinor
        Me.ControllerRevisionVersion = ControllerRevision
        Me.MemoryVersion = ControllerMemoryVersion
        Me.TemperatureUnit = strTemperatureUnit
        Me.PressureUnit = strPressureUnit
        Me.LengthUnit = strLengthUnit
        Me.CapcityUnit = strCapcityUnit
        Me.WeightUnit = strWeightUnit
        Me.VolumeUnit = strVolumeUnit
    End Sub

    ''' <summary>
    ''' Replaces only the six unit strings and keeps HouseFound, type and versions as they were, so
    ''' it can follow either of the other overloads.
    ''' </summary>
    Public Sub Update(ByVal strTemperatureUnit As String, ByVal strPressureUnit As String, ByVal strLengthUnit As String, ByVal strCapcityUnit As String, ByVal strWeightUnit As String, ByVal strVolumeUnit As String)
        Me.TemperatureUnit = strTemperatureUnit
        Me.PressureUnit = strPressureUnit
        Me.LengthUnit = strLengthUnit
        Me.CapcityUnit = strCapcityUnit
        Me.WeightUnit = strWeightUnit
        Me.VolumeUnit = strVolumeUnit
    End Sub
End Class

''' <summary>
''' Outcome of a validation check: a table of changes plus an error text and code.
''' </summary>
Public Class clsCheckValidationResult
    Public CheckValidationChanges As DataTable
    Public ErrorMsg As String
    Public ErrorCode As eCheckValidErrorCodes

    Public Sub New()

    End Sub

    Public Sub New(ByVal src As clsCheckValidationResult)
        Copy(src)
    End Sub

    ''' <summary>
    ''' Takes a snapshot of src. DataTable.Copy duplicates structure and rows, so later edits to
    ''' either table stay separate, while the message and code are plain assignments. src and
    ''' src.CheckValidationChanges must both be set because Copy is called on the table, and after
    ''' Reset that table is Nothing.
    ''' </summary>
    Public Sub Copy(ByVal src As clsCheckValidationResult)
        Me.CheckValidationChanges = src.CheckValidationChanges.Copy
        Me.ErrorMsg = src.ErrorMsg
        Me.ErrorCode = src.ErrorCode
    End Sub

    ''' <summary>
    ''' Sets the no-error state: no table, empty message, EC_NoError. The parameterless constructor
    ''' does not call this, so a new instance has ErrorMsg Nothing rather than empty.
    ''' </summary>
    Public Sub Reset()
        Me.CheckValidationChanges = Nothing
        Me.ErrorMsg = String.Empty
        Me.ErrorCode = eCheckValidErrorCodes.EC_NoError
    End Sub
End Class

''' <summary>
''' Minimum, maximum and message are held as strings; IsPreventUnitConversion starts False.
''' </summary>
Public Class clsNumricMinMaxValueObject
    Public MinValue As String
    Public MaxValue As String
    Public Message As String
    Public IsPreventUnitConversion As Boolean = False

    Public Sub New()

    End Sub

    Public Sub New(ByVal src As clsNumricMinMaxValueObject)
        Copy(src)
    End Sub

    ''' <summary>
    ''' Copies all four fields. Strings are immutable, so later assignments on either object do not
    ''' affect the other.
    ''' </summary>
    Public Sub Copy(ByVal src As clsNumricMinMaxValueObject)
        Me.MaxValue = src.MaxValue
        Me.MinValue = src.MinValue

        Me.Message = src.Message
        Me.IsPreventUnitConversion = src.IsPreventUnitConversion
    End Sub

    ''' <summary>
    ''' MaxValue and MinValue are strings, so the integer -1 is converted implicitly and both become
    ''' the text "-1".
    ''' </summary>
    Public Sub Reset()
        Me.MaxValue = -1
        Me.MinValue = -1
        Me.Message = String.Empty
        Me.IsPreventUnitConversion = False
    End Sub
End Class

''' <summary>
''' One element of a page: a content type, named parameters and a list of CSS strings; the
''' parameterless constructor creates both collections empty.
''' </summary>
Public Class clsPageContentItem
    Public Type As eContentType
    Public Param As Dictionary(Of String, Object)
    Public lsCss As List(Of String)

    Public Sub New()
        Param = New Dictionary(Of String, Object)
        lsCss = New List(Of String)
    End Sub
    ''' <summary>
    ''' Copies into new containers, so adding or removing entries on the copy leaves the source
    ''' alone. The parameter values are the same objects in both, so a mutable value changed in
    ''' place shows in both. pagecontent and both of its collections must be non-Nothing, because
    ''' the Dictionary and List constructors reject Nothing.
    ''' </summary>
    Public Sub New(ByVal pagecontent As clsPageContentItem)
        Me.Type = pagecontent.Type
        Me.Param = New Dictionary(Of String, Object)(pagecontent.Param)
        Me.lsCss = New List(Of String)(pagecontent.lsCss)
    End Sub
End Class

''' <summary>
''' Page attached to a menu: titles, command IDs, content elements and flags.
''' </summary>
Public Class clsPage
    Public MenuID As Integer
    Public Title As String
    Public SubTitle As String
    Public listCommandID As List(Of Object)
    Public lsElement As List(Of clsPageContentItem)
    Public IsCacheAvailability As Boolean
    Public IsHistoryTable As Boolean
    Public AffectedMenus() As String
    Public IsSendToAll As Boolean

    ''' <summary>
    ''' Starts with empty command and element lists; AffectedMenus stays Nothing.
    ''' </summary>
    Public Sub New()
        listCommandID = New List(Of Object)
        lsElement = New List(Of clsPageContentItem)
    End Sub
    ''' <summary>
    ''' Copy constructor used by clsMenuItem.Clone. Numbers, flags and strings are copied.
    ''' listCommandID and AffectedMenus are assigned directly, so the copy shares the same list and
    ''' array as page. page must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal page As clsPage)
        MenuID = page.MenuID
        Title = page.Title
        SubTitle = page.SubTitle
        listCommandID = page.listCommandID
        AffectedMenus = page.AffectedMenus
        IsCacheAvailability = page.IsCacheAvailability
        IsHistoryTable = page.IsHistoryTable
        IsSendToAll = page.IsSendToAll

        ' Each element is rebuilt through the clsPageContentItem copy constructor, so the element
        ' containers are separate. If the source has no element list, lsElement stays Nothing,
        ' because this constructor does not run the parameterless one.
        If page.lsElement IsNot Nothing Then
            lsElement = New List(Of clsPageContentItem)
            page.lsElement.ForEach(Sub(item As clsPageContentItem)
                                       lsElement.Add(New clsPageContentItem(item))
                                   End Sub)
        End If
    End Sub
End Class


''' <summary>
''' Shape like clsPage without the flags; both lists are created inline, so they are never Nothing
''' on a new instance.
''' </summary>
Public Class clsSetPointPage
    Public MenuID As Integer
    Public Title As String
    Public SubTitle As String
    Public listCommandID As New List(Of Object)
    Public lsElement As New List(Of clsPageContentItem)
End Class

''' <summary>
''' Node of a menu tree: identity, parent, names, commands, CSS, its page, set-point pages keyed by
''' string, and child nodes in SubMenus.
''' </summary>
Public Class clsMenuItem
    Implements ICloneable

    Public ID As Integer
    Public MenuName As String
    Public MenuParentID As Integer
    Public MenuParentName As String
    Public MenuMultiLanguageNames As List(Of String)
    Public listCommandID As List(Of Object)
    Public SubMenus As List(Of clsMenuItem)
    Public SortOrder As Integer
    Public strIconID As String
    Public URL As String
    Public lsMenuCss As List(Of String)
    Public m_objPage As clsPage
    Public m_objSetPointPage As Dictionary(Of String, clsPage)
    Public CacheAvailability As Boolean
    Public IsHistoryTable As Boolean
    Public AffectedMenus() As String
    Public DependentTable As String
    Public DynamicListsTable As DataTable
    Public IsBackToMainScreenAfterSPSave As Boolean
    Public TableRefreshRate As Integer
    Public IsSendToAll As Boolean

    ''' <summary>
    ''' Deep copy of the node and its whole subtree. MenuMultiLanguageNames, listCommandID,
    ''' lsMenuCss and m_objPage must be set, because the List constructor rejects Nothing and the
    ''' clsPage copy constructor dereferences its argument. DynamicListsTable, AffectedMenus,
    ''' m_objSetPointPage and SubMenus may be Nothing, and in that case they stay Nothing in the
    ''' clone.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim NewItem As New clsMenuItem
        NewItem.ID = Me.ID
        NewItem.MenuName = Me.MenuName
        NewItem.MenuParentID = Me.MenuParentID
        NewItem.MenuParentName = Me.MenuParentName
        NewItem.MenuMultiLanguageNames = New List(Of String)(Me.MenuMultiLanguageNames)
        NewItem.listCommandID = New List(Of Object)(Me.listCommandID)
        NewItem.SortOrder = Me.SortOrder
        NewItem.strIconID = Me.strIconID
        NewItem.URL = Me.URL
        ' DataTable.Copy gives the clone its own rows, so edits to either table stay apart.
        If Me.DynamicListsTable IsNot Nothing Then
            NewItem.DynamicListsTable = New DataTable
            NewItem.DynamicListsTable = Me.DynamicListsTable.Copy
        End If
        NewItem.lsMenuCss = New List(Of String)(Me.lsMenuCss)
        NewItem.IsBackToMainScreenAfterSPSave = Me.IsBackToMainScreenAfterSPSave
        NewItem.TableRefreshRate = Me.TableRefreshRate
        NewItem.IsSendToAll = Me.IsSendToAll
        NewItem.IsHistoryTable = Me.IsHistoryTable
        NewItem.CacheAvailability = Me.CacheAvailability
        ' Array.Clone makes a new array holding the same strings, so replacing an entry in one
        ' array does not touch the other.
        NewItem.AffectedMenus = If(Me.AffectedMenus Is Nothing, Nothing, CType(Me.AffectedMenus.Clone, String()))
        NewItem.DependentTable = Me.DependentTable
        ' Through the clsPage copy constructor the content elements are new, but the page's
        ' listCommandID and AffectedMenus are still shared with the source page.
        NewItem.m_objPage = New clsPage(Me.m_objPage)
        ' Copies each set-point page under the same key. Keys are unique in the source dictionary,
        ' so Add cannot hit a duplicate.
        If Me.m_objSetPointPage IsNot Nothing Then
            NewItem.m_objSetPointPage = New Dictionary(Of String, clsPage)
            For Each key As String In Me.m_objSetPointPage.Keys
                NewItem.m_objSetPointPage.Add(key, New clsPage(Me.m_objSetPointPage(key)))
            Next
        End If

        ' Each child is cloned the same way, in the same order. A tree three levels deep therefore
        ' runs three nested Clone calls and yields a fully separate tree.
        If SubMenus IsNot Nothing Then
            NewItem.SubMenus = New List(Of clsMenuItem)
            Me.SubMenus.ForEach(Sub(item As clsMenuItem)
                                    NewItem.SubMenus.Add(CType(item.Clone, clsMenuItem))
                                End Sub)
        End If
        Return NewItem
    End Function


End Class

''' <summary>
''' Field-by-field copy of a ControllerInfo from an imported library.
''' </summary>
Public Class clsControllerInfo
    Public ControllerID As Integer
    Public ControllerName As String
    Public strControllerType As String
    Public ControllerMemoryVersion As Integer
    Public ControllerVersionMajor As Integer
    Public ControllerVersionMinor As Integer
    Public ControllerVersionRevision As Integer
    Public MainScreenIndex As Byte
    Public ClassName As String
    Public ControllerType As ControllerType
    Public TheMenu As Object = Nothing

    ''' <summary>
    ''' TheMenu is assigned directly, without cloning.
    ''' </summary>
    Public Sub New(ByVal OriginalControllerInfo As ControllerInfo)
        Me.ControllerID = OriginalControllerInfo.ControllerID
        Me.ControllerName = OriginalControllerInfo.ControllerName
        Me.strControllerType = OriginalControllerInfo.strControllerType
        Me.ControllerMemoryVersion = OriginalControllerInfo.ControllerMemoryVersion
        Me.ControllerVersionMajor = OriginalControllerInfo.ControllerVersionMajor
        Me.ControllerVersionMinor = OriginalControllerInfo.ControllerVersionMinor
        Me.ControllerVersionRevision = OriginalControllerInfo.ControllerVersionRevision
        Me.MainScreenIndex = OriginalControllerInfo.MainScreenIndex
        Me.ClassName = OriginalControllerInfo.ClassName
        Me.ControllerType = OriginalControllerInfo.ControllerType
        Me.TheMenu = OriginalControllerInfo.TheMenu
    End Sub

End Class

''' <summary>
''' Stores the three references it is given and makes no copies.
''' </summary>
Public Class clsControllerLayout
    Public HouseStatus As clsHouseStatus
    Public ControllerInfo As clsControllerInfo
    Public Menu As clsMenuItem
    Public Sub New(ByVal HouseStatus As clsHouseStatus, ByVal ControllerInfo As clsControllerInfo, ByVal Menu As clsMenuItem)
        Me.HouseStatus = HouseStatus
        Me.ControllerInfo = ControllerInfo
        Me.Menu = Menu
    End Sub
End Class

''' <summary>
''' Client settings: names and folders, serial port and baud rate, limits, language index and
''' communication mode.
''' </summary>
Public Class GUIConfig
    ''' <summary>
    ''' Default of 32 for the site controller count. MaxSiteControllers is not initialized from this
    ''' constant here, so on a new instance it is 0.
    ''' </summary>
    Public Const DEFAULT_MAX_SITE_CONTROLLERS As Integer = 32

    Public FarmName As String
    Public WorkingFolder As String
    Public GlobalFolderAvailbleForWritingFiles As String
    Public ProtocolInboxFolder As String
    Public ProtocolOutboxFolder As String
    Public ProtocolErrorFolder As String
    Public ProtocolCompleteFolder As String
    Public GatewayInboxFolder As String
    Public GatewayOutboxFolder As String
    Public GatewayErrorFolder As String
    Public GatewayCompleteFolder As String
    Public COM_PORT As String
    Public Baudrate As Integer
    Public MaxSiteControllers As Integer
    ''' <summary>
    ''' ClientLanguageIndex starts at 1 and IsOfflineCommunication at False; AppSettingsDictionary
    ''' is Nothing until assigned.
    ''' </summary>
    Public ClientLanguageIndex As Integer = 1
    Public CommunicationType As eCommType
    Public IsOfflineCommunication As Boolean = False
    Public FarmType As eHouseType

    Public AppSettingsDictionary As Dictionary(Of String, String)
End Class

''' <summary>
''' Unit choices and language; the parameterless constructor leaves every enum at its zero value.
''' </summary>
Public Class clsSystemConfig
    Public eTemperatureUnit As TempUnits
    Public ePressureUnit As PressureUnits
    Public eLengthUnit As LengthUnits
    Public eCapcityUnit As CapcityUnits
    Public eWeightUnit As WeightUnits
    Public eLangauge As Lang

    Public Sub New()

    End Sub

    Public Sub New(ByVal TemperatureUnit As TempUnits, ByVal PressureUnit As PressureUnits, ByVal LengthUnit As LengthUnits, ByVal CapcityUnit As CapcityUnits, ByVal WeightUnit As WeightUnits, ByVal Langauge As Lang)
        Me.eTemperatureUnit = TemperatureUnit
        Me.ePressureUnit = PressureUnit
        Me.eLengthUnit = LengthUnit
        Me.eCapcityUnit = CapcityUnit
        Me.eWeightUnit = WeightUnit
        Me.eLangauge = Langauge
    End Sub
End Class

''' <summary>
''' Status summary: growth day, controller clock, a text status and several flags.
''' </summary>
Public Class clsOverviewStatus
    Public GrowthDay As Integer
    Public ControllerDT As structDT
    Public HouseBoordingStatus As String
    Public AlarmFlag As Boolean
    Public SignatureFlag As Boolean
    Public IsControllerLocked As Boolean
    Public SirenStatus As eSirenStatus

End Class

''' <summary>
''' Temperatures are kept as text next to their message strings; only ReminderDay is numeric.
''' </summary>
Public Class clsTempReminderStatus
    Public TempReminderMsg As String
    Public ReferenceTemperatureMsg As String
    Public PreviousTemperatureMsg As String
    Public ReminderDayMsg As String
    Public ReferenceTemperature As String
    Public PreviousTemperature As String
    Public ReminderDay As Integer
End Class

Public Class clsWarningStatus
    Public WarningMsg As String
End Class

''' <summary>
''' Users and Rooms have no initializers and are Nothing until lists are assigned.
''' </summary>
Public Class clsControllerStatus
    Public HouseBroodingMode As eHouseBroodingMode
    Public SirenStatus As eSirenStatus
    Public ControllerDT As structDT
    Public GrowthDay As Integer
    Public IsLocked As Boolean
    Public Users As List(Of clsUser)
    Public Rooms As List(Of clsRoomStatus)
End Class

Public Class clsAlarm
    ''' <summary>
    ''' Day -1 is stored as 0, so Day -1 gives 0 and Day 12 stays 12. AlarmTime is nullable and is
    ''' kept as given, including Nothing.
    ''' </summary>
    Public Sub New(ByVal HouseNumber As Integer, ByVal Day As Integer, ByVal AlarmTime As Nullable(Of TimeSpan), ByVal IsActive As Boolean, ByVal Message As String)
        Me.HouseNumber = HouseNumber
        Me.Day = If(Day = -1, 0, Day)
        Me.AlarmTime = AlarmTime
        Me.IsActive = IsActive
        Me.Message = Message
    End Sub
    Public HouseNumber As Integer
    Public Day As Integer
    Public AlarmTime As Nullable(Of TimeSpan)
    Public IsActive As Boolean
    Public Message As String
End Class

''' <summary>
''' Stores the three values exactly as passed, with no checks or transformation.
''' </summary>
Public Class clsUser
    Sub New(ByVal Username As String, ByVal Password As String, ByVal IsReadOnly As Boolean)
        Me.Username = Username
        Me.Password = Password
        Me.IsReadOnlyPermissions = IsReadOnly
    End Sub

    Public Username As String
    Public Password As String
    Public IsReadOnlyPermissions As Boolean
End Class

''' <summary>
''' Rooms is created empty on construction, but as a settable property it can be replaced, including
''' with Nothing.
''' </summary>
Public Class clsHouseStatus
    Public Property HouseNumber As Integer
    Public Property HouseType As eHouseType

    Public Property ConnectionStatus As eConnectionStatus
    Public Property Rooms As New List(Of clsRoomStatus)

    ''' <summary>
    ''' True only when Rooms exists and has at least one entry; AndAlso stops before Count when
    ''' Rooms is Nothing. The Boolean is returned boxed as Object.
    ''' </summary>
    Public ReadOnly Property HaveRooms As Object
        Get
            Return Rooms IsNot Nothing AndAlso Rooms.Count > 0
        End Get
    End Property

End Class

''' <summary>
''' AvgTemperature is text, and Alerts has no initializer, so it is Nothing until set.
''' </summary>
Public Class clsRoomStatus
    Public Property RoomNumber As Integer
    Public Property ConnectionStatus As eConnectionStatus
    Public Property SirenStatus As eSirenStatus
    Public Property AvgTemperature As String
    Public Property Alerts As List(Of clsAlarm)
    Public Property GrowthDay As Integer
    Public Property Time As Date
    Public Property HouseMode As eHouseBroodingMode

End Class

''' <summary>
''' Switch number, its status and a change flag, all auto-properties with no logic.
''' </summary>
Public Class clsSwitchInfo
    Public Property SwitchNumber As Integer
    Public Property SwitchStatus As eSwitchStatus
    Public Property IsSwitchChange As Boolean

End Class

''' <summary>
''' Seven unit selections, each a private backing field behind a property with no validation or side
''' effects.
''' </summary>
Public Class clsUnits
    Private m_temp_unit As eTempUnits
    Private m_weight_unit As eWeightUnits
    Private m_PressureUnit As ePressureUnits
    Private m_capacity_unit As eCapacityUnits
    Private m_length_unit As eLengthUnits
    Private m_speed_unit As eSpeedUnits
    Private m_volumeFluid_unit As eVolumeFluidUnits

    Public Property TemperatureUnit As eTempUnits
        Get
            Return m_temp_unit
        End Get
        Set(ByVal value As eTempUnits)
            m_temp_unit = value
        End Set
    End Property

    Public Property WeightUnit As eWeightUnits
        Get
            Return m_weight_unit
        End Get
        Set(ByVal value As eWeightUnits)
            m_weight_unit = value
        End Set
    End Property

    Public Property PressureUnit As ePressureUnits
        Get
            Return m_PressureUnit
        End Get
        Set(ByVal value As ePressureUnits)
            m_PressureUnit = value
        End Set
    End Property

    Public Property CapacityUnit As eCapacityUnits
        Get
            Return m_capacity_unit
        End Get
        Set(ByVal value As eCapacityUnits)
            m_capacity_unit = value
        End Set
    End Property

    Public Property LengthUnit As eLengthUnits
        Get
            Return m_length_unit
        End Get
        Set(ByVal value As eLengthUnits)
            m_length_unit = value
        End Set
    End Property

    Public Property SpeedUnit As eSpeedUnits
        Get
            Return m_speed_unit
        End Get
        Set(ByVal value As eSpeedUnits)
            m_speed_unit = value
        End Set
    End Property

    Public Property VolumeFluidUnits As eVolumeFluidUnits
        Get
            Return m_volumeFluid_unit
        End Get
        Set(ByVal value As eVolumeFluidUnits)
            m_volumeFluid_unit = value
        End Set
    End Property
End Class

''' <summary>
''' Communication test outcome: result code, error details and message; the parameterless
''' constructor leaves all three at their defaults.
''' </summary>
Public Class clsComTestResult
    Public ComTestResult As eComTestResult
    Public CommunicarionErrorInfo As CommunicarionErrorInfo
    Public Message As String

    Public Sub New()

    End Sub

    Public Sub New(ByVal ComTestResult As eComTestResult, ByVal CommunicarionErrorInfo As CommunicarionErrorInfo, ByVal Message As String)
        Me.ComTestResult = ComTestResult
        Me.CommunicarionErrorInfo = CommunicarionErrorInfo
        Me.Message = Message
    End Sub
End Class

''' <summary>
''' One scan update for a house: type, result, message enum and the controller strings.
''' </summary>
Public Class clsHouseScan
    Public intHouseNumber As Integer
    Public eScanUpdateType As eScanUpdateType
    Public eScanUpdateResult As eScanUpdateResult
    Public eScanUpdateMessage As eScanUpdateMessage
    Public strController As String
    Public strControllerType As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' When omitted, eScanUpdateMessage takes the enum's 0 value and both strings are empty.
    ''' </summary>
    Public Sub New(ByVal intHouseNumber As Integer, ByVal eScanUpdateType As eScanUpdateType, ByVal eScanUpdateResult As eScanUpdateResult, Optional ByVal eScanUpdateMessage As eScanUpdateMessage = 0, Optional ByVal strController As String = "", Optional ByVal strControllerType As String = "")
        Me.intHouseNumber = intHouseNumber
        Me.eScanUpdateType = eScanUpdateType
        Me.eScanUpdateResult = eScanUpdateResult
        Me.eScanUpdateMessage = eScanUpdateMessage
        Me.strController = strController
        Me.strControllerType = strControllerType
    End Sub
End Class

''' <summary>
''' Loading progress of one house, with the percentage carried as text.
''' </summary>
Public Structure structLoadingHousePercentage
    Public intHouseNumber As Integer
    Public strPersantage As String
    Public Sub New(ByVal intHouseNumber As Integer, ByVal strPersantage As String)
        Me.intHouseNumber = intHouseNumber
        Me.strPersantage = strPersantage
    End Sub
End Structure

''' <summary>
''' Arguments for a house search. The list of house numbers is stored by reference, so later changes
''' made through the caller's list are seen here. The only constructor always overwrites the Nothing
''' initializer with its argument.
''' </summary>
Public Class SearchCallArguments
    Public RequestID As String
    Public TokenID As String
    Public HousesNumberToFind As List(Of Integer) = Nothing
    Public ClientLanguageIndex As Integer
    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal HousesNumberToFind As List(Of Integer), ByVal ClientLanguageIndex As Integer)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.HousesNumberToFind = HousesNumberToFind
        Me.ClientLanguageIndex = ClientLanguageIndex
    End Sub
End Class
