' Holds application-wide limits, folder paths under the user's roaming application data folder
' named after the executing assembly, and refresh and retry settings. DataFolder returns a Data
' folder beside the assembly.
Imports System.Reflection
Public Module modConsts
    Public Const MAX_CONTROLLERS As Byte = 63           'Maximum controllers....
    Public Const MAX_SECONDERY3_CONTROLLERS As Byte = 4
    Public Const COMM_ALARM As Short = 5
    Public Const TOTAL_MENUS As Short = 24
    Public Const NUM_OF_LAYERS As Short = 4
    Public Const NUM_OF_CONNECTIONS_TYPE As Short = 6
    Public Const DDriveLogsFolder As String = "D:\WebApps\VELVONO\ValbeTix\"


    ''' <summary>
    ''' Module fields initialize in declaration order, so this value must stay above the paths built
    ''' from it. Those paths are computed once, so changing this field later does not move them.
    ''' </summary>
    Public ApplicationDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & Assembly.GetExecutingAssembly().GetName().Name & "\"
    Public LanguageFolder As String = ApplicationDataFolder & "LanguageFiles\"
    Public SettingFolder As String = ApplicationDataFolder & "Setting\"
    Public XMLFolder As String = ApplicationDataFolder & "Xml\"
    Public MetadataFolder As String = ApplicationDataFolder & "Setting\Metadata\"
    Public DBFolder As String = ApplicationDataFolder & "DB\"
    Public HistoryFolder As String = ApplicationDataFolder & "History\"
    Public LogsFolder As String = ApplicationDataFolder & "Logs\"
    Public OfflineFolder As String = ApplicationDataFolder & "Offline\"
    Public SkinFolder As String = ApplicationDataFolder & "Skins\"
    Public ManualsFolder As String = ApplicationDataFolder & "Manuals\"
    Public UpdateFolder As String = ApplicationDataFolder & "Update\"
    Public TestingFolder As String = ApplicationDataFolder & "Testing\"
    ''' <summary>
    ''' Has no trailing backslash, so text appended to it becomes part of the last folder name, for
    ''' example ...\Skins\Skin plus a suffix.
    ''' </summary>
    Public SpecialSkinFolder As String = SkinFolder & "Skin"
    Public ProtocolInboxFolder As String = ApplicationDataFolder & "Parser_Inbox\"
    Public ProtocolOutboxFolder As String = ApplicationDataFolder & "Parser_Outbox\"
    Public ProtocolCompleteFolder As String = ApplicationDataFolder & "Parser_Complete\"
    Public ProtocolErrorFolder As String = ApplicationDataFolder & "Parser_Dumped\"
    ''' <summary>
    ''' All four gateway folders point to the same GW_Dumped directory.
    ''' </summary>
    Public GatewayInboxFolder As String = ApplicationDataFolder & "GW_Dumped\"
    Public GatewayOutboxFolder As String = ApplicationDataFolder & "GW_Dumped\"
    Public GatewayErrorFolder As String = ApplicationDataFolder & "GW_Dumped\"
    Public GatewayCompleteFolder As String = ApplicationDataFolder & "GW_Dumped\"
    ''' <summary>
    ''' These settings start at 0 until assigned; the trailing comments show typical values.
    ''' </summary>
    Public MainScreenRefreshIntervalInMs As Integer      '3000
    Public FastMainScreenRefreshIntervalInMs As Integer ' 500
    Public MainScreenIdleIntervalInMs As Integer    '10000
    Public IdleMainScreenRefreshIntervalInMs As Integer     '12000
    Public IdleFastMainScreenRefreshIntervalInMs As Integer ' 3000
    Public RNblControllerWatchDogMultiplier As Integer  'FT-530
    Public NumberOfPingsAttempt As Integer 'FT-477

    ''' <summary>
    ''' Converts the assembly's CodeBase URI to a local path and appends Data with a trailing
    ''' backslash, so an assembly in ...\bin gives ...\bin\Data\. If there is no directory, the
    ''' result is just "\".
    ''' </summary>
    Public Function DataFolder() As String
        Dim codeBase As String = Assembly.GetExecutingAssembly().GetName().CodeBase
        Dim uri As New Uri(codeBase)
        Dim dirPath As String = IO.Path.GetDirectoryName(uri.LocalPath)
        If dirPath IsNot Nothing Then DataFolder = IO.Path.Combine(dirPath, "Data")
        Return DataFolder & "\"
    End Function

End Module
