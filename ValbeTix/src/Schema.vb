' Holds site data structures that are filled in two steps: Initialize creates empty or default
' lists, then copy_exist_set copies a loaded or supplied set on top of them. SiteControllersNames
' keeps 64 controller names. SiteImage_Setting keeps house IDs and controller attributes, and
' derives from them the lists of types and version strings that its lookup functions search.
' SensorsUploadSetting keeps the sensor upload account and server. The lookup functions need
' Initialize or a copy to have run first, because until then their lists are Nothing.
Imports DalnoMex

#Region "Data Setiings"

#Region "8 X 64 controllers names"
''' <summary>
''' 8 X 64 controllers names
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure SiteControllersNames
    Public ControllersNames As List(Of String)

    ''' <summary>
    ''' Each name defaults to its position as text, so the list holds "1" through "64".
    ''' </summary>
    Public Sub Initialize()
        ControllersNames = New List(Of String)
        For e As Integer = 1 To 64
            ControllersNames.Add(CStr(e))
        Next
    End Sub

    ''' <summary>
    ''' A Nothing list keeps the 64 defaults. An empty list leaves no names, and any count or
    ''' duplicates are copied as they are.
    ''' </summary>
    Public Sub copy_exist_set(ByVal exist_set As SiteControllersNames)
        Initialize()
        If exist_set.ControllersNames IsNot Nothing Then
            ControllersNames.Clear()
            ControllersNames.AddRange(exist_set.ControllersNames.ToArray)
        End If
    End Sub
End Structure
#End Region

#Region "siteImage_Settings"
''' <summary>
''' This is the main data saved in the site
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure SiteImage_Setting
    Public NumberOfHousesToSearch As Byte
    Public HousesIDs As List(Of Integer)
    Public HousesControllersAttribute As List(Of ControllerInfo)
    Public ControllersType As List(Of ControllerType)
    Public ControllersVersions As List(Of String)

    Public Sub Initialize()
        HousesIDs = New List(Of Integer)
        HousesControllersAttribute = New List(Of ControllerInfo)
        ControllersType = New List(Of ControllerType)
        ControllersVersions = New List(Of String)
    End Sub

    Public Sub copy_exist_set(ByVal exist_set As SiteImage_Setting)
        Try
            Initialize()
            If IsNothing(exist_set) Then Exit Sub
            ' Initialize does not touch this field, so when the check fails it keeps the value
            ' this instance already had.
            If Utilities.has_valid_value(exist_set.NumberOfHousesToSearch, 0, 1) Then
                NumberOfHousesToSearch = exist_set.NumberOfHousesToSearch
            End If
            ' If either list is missing, the copy stops with all four lists empty.
            If exist_set.HousesIDs Is Nothing Then Exit Sub
            If exist_set.HousesControllersAttribute Is Nothing Then Exit Sub
            HousesIDs.AddRange(exist_set.HousesIDs.ToArray)
            HousesControllersAttribute.AddRange(exist_set.HousesControllersAttribute.ToArray)
            ' A failed parse adds no type but still adds a version. ControllersType can therefore
            ' be shorter than HousesControllersAttribute and ControllersVersions, so their
            ' positions need not line up.
            For Each info As ControllerInfo In HousesControllersAttribute
                ' Enum.Parse throws on a type name that ControllerType does not contain. That
                ' exception is logged, the type is skipped and the remaining controllers are still read.
                Try
                    ControllersType.Add(CType([Enum].Parse(GetType(ControllerType), info.strControllerType), ControllerType))
                Catch ex As ArgumentException
                    Utilities.WriteErrorToFile("clsXML", "SiteImage_Setting", 0, 0, ex.ToString)
                End Try
                ' The parts are joined with a dot. For example, 4, 7 and 10 give "4.7.10".
                ControllersVersions.Add(info.ControllerVersionMajor.ToString & "." & info.ControllerVersionMinor.ToString & "." & info.ControllerVersionRevision.ToString)
            Next
        Catch ex As Exception
            ' Any other failure is logged and leaves in place whatever was added before it.
            Utilities.WriteErrorToFile("clsXML", "SiteImage_Setting", 0, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Converts each Byte ID to Integer and copies the attributes, but fills neither
    ''' ControllersType nor ControllersVersions, so both lookups return False after this overload. A
    ''' Nothing argument is caught and logged.
    ''' </summary>
    Public Sub copy_exist_set(ByVal HousesIDs As List(Of Byte), ByVal HousesControllersAttribute As List(Of ControllerInfo))
        Try
            Initialize()
            Me.HousesIDs.AddRange(HousesIDs.Select(Function(id) CInt(id)))
            Me.HousesControllersAttribute.AddRange(HousesControllersAttribute.ToArray)
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsXML", "SiteImage_Setting", 0, 0, ex.ToString)
        End Try
    End Sub

    Public Function ControllerTypeExistInImage(ByVal ControllerType As ControllerType) As Boolean
        ' Compares enum values, so it returns True when at least one parsed controller has this
        ' type.
        Return ControllersType.Contains(ControllerType)
    End Function

    ''' <summary>
    ''' Needs at least three elements. It builds the same key as copy_exist_set, so {5, 10, 0}
    ''' becomes "5.10.0".
    ''' </summary>
    Public Function ControllerVersionExistInImage(ByVal ControllerVersion As Integer()) As Boolean
        Dim version As String = ControllerVersion(0).ToString & "." & ControllerVersion(1).ToString & "." & ControllerVersion(2).ToString
        ' The match is on exact text, so {4, 7, 10} matches "4.7.10" but not "4.07.10".
        Return ControllersVersions.Contains(version)
    End Function
End Structure
#End Region

#End Region


#Region "Sensors Settings"
Public Structure SensorsUploadSetting
    Public AccountID As Int16
    Public AccountName As String
    Public ServerIP As String
    Public ServerPortNumber As Int16
    Public EnableSensorDBRemoteUpload As Boolean
    Public SensorDBOfflineMode As Boolean
    Public SaveSensorDBOfflineModeData As Boolean

#Region "Initialize"

    ''' <summary>
    ''' Starts from an empty account and server, port 80 and every upload switch off.
    ''' </summary>
    Public Sub Initialize()
        AccountID = 0
        AccountName = ""
        ServerIP = ""
        ServerPortNumber = 80
        '-----------------
        EnableSensorDBRemoteUpload = False
        SensorDBOfflineMode = False
        SaveSensorDBOfflineModeData = False
    End Sub

#End Region

#Region "Copy"

    ''' <summary>
    ''' Each field is copied only when Utilities.has_valid_value accepts it against the default that
    ''' Initialize has just set; otherwise the default stays.
    ''' </summary>
    Public Sub copy_exist_set(ByVal exist_set As SensorsUploadSetting)
        Initialize()
        '---------------
        If Utilities.has_valid_value(exist_set.AccountID, Nothing, AccountID) Then AccountID = exist_set.AccountID
        If Utilities.has_valid_value(exist_set.AccountName, Nothing, AccountName) Then AccountName = exist_set.AccountName
        If Utilities.has_valid_value(exist_set.ServerIP, Nothing, ServerIP) Then ServerIP = exist_set.ServerIP
        If Utilities.has_valid_value(exist_set.ServerPortNumber, Nothing, ServerPortNumber) Then ServerPortNumber = exist_set.ServerPortNumber
        '-----------------
        If Utilities.has_valid_value(exist_set.EnableSensorDBRemoteUpload, Nothing, EnableSensorDBRemoteUpload) Then EnableSensorDBRemoteUpload = exist_set.EnableSensorDBRemoteUpload
        If Utilities.has_valid_value(exist_set.SensorDBOfflineMode, Nothing, SensorDBOfflineMode) Then SensorDBOfflineMode = exist_set.SensorDBOfflineMode
        If Utilities.has_valid_value(exist_set.SaveSensorDBOfflineModeData, Nothing, SaveSensorDBOfflineModeData) Then SaveSensorDBOfflineModeData = exist_set.SaveSensorDBOfflineModeData
    End Sub

#End Region
End Structure
#End Region
