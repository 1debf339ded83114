' Holds the Utilities class's shared constants, text-key lists, lookup tables and its logging
' entry points. The tag-name constants and language-key lists are plain text tables. The
' controller-type sets group controller kinds. Every log writer forwards to one shared logger
' object that InitLogger creates, and drops its output while that object is Nothing. The
' performance writers follow the same pattern behind their own flag, which InitPerformanceLogger
' must set first. ConvertFastHistoryDBTableToString turns a DataTable into fixed-width text with
' the help of the two column-width helpers below it.
Imports System.IO
Imports System.Threading

Partial Public Class Utilities

    Public Const MDT_DEVICE_STRING As String = "Device"
    Public Const MDT_WATER_STRING As String = "Water"
    Public Const MDT_SEPERATOR As String = "_"
    ' Tags For XML
    Public Const MDT_FIELD As String = "FieldName"
    Public Const MDT_COMMANDID As String = "CommandID"
    Public Const MDT_DATATYPE As String = "DataType"
    Public Const MDT_FIELDTYPE As String = "FieldType"
    Public Const MDT_UNITTYPE As String = "UnitType"
    Public Const MDT_MINVAL As String = "MinValue"
    Public Const MDT_MAXVAL As String = "MaxValue"
    Public Const MDT_DEFAULT_VALUE As String = "DefaultValue"

    Public Const MDT_COLUMN_FROM As String = "FromCol"
    Public Const MDT_COLUMN_TO As String = "ToCol"
    Public Const MDT_ROW_FROM As String = "FromRow"
    Public Const MDT_ROW_TO As String = "ToRow"
    Public Const MDT_COLUMN_HEADER As String = "HeaderText"
    Public Const MDT_COLUMN_HEADER_MOBILE As String = "MobileHeaderText"
    Public Const MDT_CAPTION_TEXT_MOBILE As String = "MobileCaptionText"
    Public Const MDT_CAPTION_TEXT As String = "CaptionText"

    Public Const MDT_GROUPNAME As String = "GroupName"
    Public Const MDT_COMBOVALUES As String = "ListOfValues"
    Public Const MDT_MOBILE_COMBOVALUES As String = "MobileListOfValues"

    Public Const MDT_VISIBLEINDEX As String = "VisibleIndex"

    Public Const MDT_LANGKEY As String = "LangKey"
    Public Const MDT_MOBILE_LANGKEY As String = "MobileLangKey"

    Public Const MDT_VISIBLE_INDEX As String = "VisibleIndex"

    Public Const MDT_TEMPLATE As String = "Template"
    Public Const MDT_IS_FILTER As String = "IsFilter"

    Public Const MDT_IS_READ_ONLY_CONDITION As String = "ReadOnlyCondition"

    Public Const MDT_FILTERS As String = "Filters"

    Public Const MDT_CONTAINER_ID As String = "ContainerID"

    Public Const UNITTYPE_DEVICE As String = "UT_DEVICEID"
    Public Const INDICATOR_FUNCTION As String = "Function"
    Public Const INDICATOR_NUMBER As String = "Number"
    Public Const INDICATOR_IOTYPE As String = "IOType"

    Public Const MDT_DISPLAY_FORMAT As String = "DisplayFormat"
    Public Const MDT_EDIT_FORMAT As String = "EditFormat"
    Public Const MDT_IS_READ_ONLY As String = "IsReadOnly"

    Public Const NONE_LANGUAGE_KEY As String = "NONE_KEY"

    Public Const NEGATIVE_DAY As Integer = -7
    Public Const IGNORED_VALUE As Integer = -9999

    ''' <summary>
    ''' Separates the parts of the composite language-key entries that LANG_KEY_FEED_CYCLE_OPTIONS
    ''' builds with String.Format.
    ''' </summary>
    Public Const DELIM As String = "||"

    Public Const DeviceGroup As String = "DeviceGroup_"
    Public Const HelperDeviceGroup As String = "HelperDeviceGroup_"

#Region "Members..."
    Public Shared LoggerActive As Boolean = False
    ''' <summary>
    ''' Upper size passed to the logger constructor in InitLogger; how the cap is applied is up to
    ''' that logger.
    ''' </summary>
    Private Const MAX_LOG_FILE_SIZE As Long = 5000000
    Private Shared LogObj As TeldaRo.cTeldaRo

    ''' <summary>
    ''' Both paths are built once, when the class's shared fields are initialised, from whatever
    ''' LogsFolder holds at that moment.
    ''' </summary>
    Private Shared LoggerFileName As String = LogsFolder & My.Application.Info.ProductName & ".Log"
    Private Shared Archive As String = LogsFolder & "\Archive"
#End Region

#Region "Properties"
    Private Shared mSearchedValueParams As New List(Of Object)
    Private Shared mSearchedValue As Object
    Private Shared m_objConvertedValue As Object
    Private Shared m_strProtocolError As String
    ''' <summary>
    ''' While False, WriteLoggerFile drops every line whose function name contains
    ''' "SerialComm_PinChanged"; the default is False.
    ''' </summary>
    Public Shared show_serial_comm_event_handler_in_logger As Boolean
    'Auxilary functions for attribute, quotemark etc.
    Public Shared SIGN_QUOTEMARK As Char = """"c
    Public Shared SIGN_COMMA As Char = ","c

    Public Shared DEMO_Data As New System.Data.DataSet

    Public Shared LANG_KEY_NA As String = "LangKey_NA"
    Public Shared LANG_KEY_NONE As String = "LangKey_NONE"
    ''' <summary>
    ''' Index 0 holds the Off key and index 1 the On key; LANG_KEY_YES_NO below uses the same order,
    ''' matching enumYesNo (No = 0, Yes = 1).
    ''' </summary>
    Public Shared LANG_KEY_ON_OFF As New List(Of String)({"LangKey_Off", "LangKey_On"})
    Public Shared LANG_KEY_YES_NO As New List(Of String)({"LangKey_No", "LangKey_YES"})
    Public Shared LANG_KEY_CAPACITY_UNITS As New List(Of String)({"LangKey_M3H", "LangKey_CFM"})
    Public Shared LANG_KEY_TEMP_UNITS As New List(Of String)({"AP_TempUnits_Celsius_Sign", "AP_TempUnits_Fahrenheit_Sign"})
    Public Shared LANG_KEY_METRIC_NONE_METRIC As New List(Of String)({"AP_LengthUnits_METERIC_Sign", "AP_LengthUnits_NON_METRIC_Sign"})
    ''' <summary>
    ''' Six entries, the same count as m_arraySngPressureFactor and m_arrayStrPressureDisplayFormat,
    ''' so position i in each of the three arrays can describe one unit; the PASCAL key sits at
    ''' index 2, where the factor is 1.
    ''' </summary>
    Public Shared LANG_KEY_PRESSURE_UNIT As New List(Of String)({"AP_PressureUnits_MILIBAR_Sign", "AP_PressureUnits_INWC_Sign", "AP_PressureUnits_PASCAL", "AP_PressureUnits_CMWC_Sign", "AP_PressureUnits_MMWC_Sign", "LangKey_None"})

    Public Shared LANG_KEY_VOLUME_UNIT As New List(Of String)({"AP_VolumeFluidUnits_Litter_Sign", "AP_VolumeFluidUnits_Gallon_Sign"})
    Public Shared LANG_KEY_WEIGHT_UNIT As New List(Of String)({"AP_WeightUnits_Kg_Sign", "AP_WeightUnits_Lb_Sign"})
    ''' <summary>
    ''' The order runs Sunday to Saturday, the same numbering as System.DayOfWeek, where Sunday is
    ''' 0.
    ''' </summary>
    Public Shared LANG_KEY_NAME_OF_DAYS_OF_WEEK As New List(Of String)({"LangKey_Sunday", "LangKey_Monday", "LangKey_Tuesday", "LangKey_Wednesday", "LangKey_Thursday", "LangKey_Friday", "LangKey_Saturday"})

    ''' <summary>
    ''' With DELIM "||", index 1 reads "LangKey_ParametersOnly_2||2||$LangKey_Days", and indexes 1
    ''' to 5 carry 2 to 6 in the middle part; index 0 is the daily key and index 6 the weekly key,
    ''' seven entries in all.
    ''' </summary>
    Public Shared LANG_KEY_FEED_CYCLE_OPTIONS As New List(Of String)({"LangKey_Daily", String.Format("LangKey_ParametersOnly_2{0}2{1}$LangKey_Days", DELIM, DELIM), String.Format("LangKey_ParametersOnly_2{0}3{1}$LangKey_Days", DELIM, DELIM), String.Format("LangKey_ParametersOnly_2{0}4{1}$LangKey_Days", DELIM, DELIM), String.Format("LangKey_ParametersOnly_2{0}5{1}$LangKey_Days", DELIM, DELIM), String.Format("LangKey_ParametersOnly_2{0}6{1}$LangKey_Days", DELIM, DELIM), "LangKey_Week"})
    Public Shared LANG_KEY_RLED_ADDRESS As New List(Of String)({"Rled_LightDimmer_1", "Rled_LightDimmer_2", "Rled_LightDimmer_3", "Rled_LightDimmer_4", "Rled_LightDimmer_5", "Rled_LightDimmer_6", "Rled_LightDimmer_7", "Rled_LightDimmer_8", "Rled_LightDimmer_9", "Rled_LightDimmer_10"})

    Public Shared LANG_KEY_FEED_NO_FEED As New List(Of String)({"PP_NoFeed", "PP_Feed"})
    ' Feed scale mode: 0 automatic, 1 manual.
    Public Shared LANG_KEY_MODE As New List(Of String)({"LangKey_Auto", "LangKey_Manual"})

    ' Last index of the search image settings, one per TransportDevices value (None to OffLine).
    Public Const image_setting_size As Byte = TransportDevices.OffLine

    Public Enum enumYesNo
        No = 0
        Yes = 1
    End Enum

    ' Keys of the fixed texts that GetConstStringByEnumAndLang looks up.
    Public Enum CONST_STRING_ENUM_TYPES
        TEXT_DEFAULT_FILTER_NAME
    End Enum

    ''' <summary>
    ''' Shared by all threads. It is the lock object of WriteLoggerFile and also records each
    ''' managed thread ID that has logged, so that a thread's first line carries its call stack; IDs
    ''' are only ever added.
    ''' </summary>
    Private Shared m_loggedManagedThreadIDs As New List(Of Integer)

#End Region

#Region "labels const"
    'Used in DashBoard Screen for displaying "----"
    Public Shared DASHBOARD_NONE_STRING As String = "- - -"
#End Region


#Region "All Controllers Set Const"
    Public Shared ALL_PLATINUMS As New List(Of ControllerType)(
       {ControllerType.PLATINUM_PLUS,
        ControllerType.PLATINUM_PRO,
        ControllerType.PLATINUM_PIGS,
        ControllerType.PLATINUM_PLUS_LAYERS_PRECISION,
        ControllerType.PLATINUM_PLUS_BREEDER_PRECISION,
        ControllerType.PLATINUM_PLUS_BREEDER_STANDARD,
        ControllerType.PLATINUM_PLUS_BROILER_PRECISION,
        ControllerType.PLATINUM_PLUS_BROILER_STANDARD}
       )

    Public Shared ALL_PP_BROILER As New List(Of ControllerType)(
       {ControllerType.PLATINUM_PLUS,
        ControllerType.PLATINUM_PRO,
        ControllerType.PLATINUM_PLUS_LAYERS_PRECISION,
        ControllerType.PLATINUM_PLUS_BROILER_PRECISION,
        ControllerType.PLATINUM_PLUS_BROILER_STANDARD}
       )

    Public Shared ALL_PP_BREEDER As New List(Of ControllerType)(
       {ControllerType.PLATINUM_PLUS_BREEDER_PRECISION,
        ControllerType.PLATINUM_PLUS_BREEDER_STANDARD}
       )

    Public Shared ALL_AC As New LinkedList(Of ControllerType)(
       {ControllerType.AC2000_BREEDER,
        ControllerType.AC2000_BREEDER,
        ControllerType.AC2000_BROILER,
        ControllerType.AC2000_HP_BROILER,
        ControllerType.AC2000_PLUS_BREEDER,
        ControllerType.AC2000_PLUS_PIG,
        ControllerType.AC2000_PIG,
        ControllerType.AC2000_PLUS_BROILER}
       )

#End Region

#Region "only for DEMO No CommunicatonReallinks "
    Public Shared InDemoMode As Boolean = False ' for Demo, Dont Change
#End Region


#Region "Misc. Constants"
    Public Shared NOT_CONNECTED_IO As Integer = &HFFFF00
#End Region

#Region "Pressure Units Translations"
    ''' <summary>
    ''' Six factors that line up with LANG_KEY_PRESSURE_UNIT by position: index 2 (PASCAL) is 1.0
    ''' and index 5 (LangKey_None) is 0, so any value multiplied by the last factor becomes 0.
    ''' </summary>
    Private Shared m_arraySngPressureFactor() As Single = {0.00999F, 0.0040147F, 1.0F, 0.010197F, 0.10197F, 0F}
    ''' <summary>
    ''' One display format for each of the same six positions; the decimals vary by unit, from none
    ''' at indexes 2 and 5 to three at indexes 0, 1 and 3.
    ''' </summary>
    Private Shared m_arrayStrPressureDisplayFormat() As String = {"{0: 0.000}", "{0:0.000}", "{0:0}", "{0:0.000}", "{0:0.00}", "{0:0}"}
#End Region

#Region "Thread Safe object"
    Private Shared syncLockObj As New Object
#End Region

    ''' <summary>
    ''' Filled once with every value of the Lang enum, in ascending order of underlying value as
    ''' Enum.GetValues returns them.
    ''' </summary>
    Private Shared m_arrLanguages() As Lang = [Enum].GetValues(GetType(Lang))

    ''' <summary>
    ''' A 2x2 table of switch images: row 0 gives SwitchDown in both columns, while row 1 gives
    ''' SwitchCenter in column 0 and SwitchUp in column 1.
    ''' </summary>
    Public Shared RelaySwitchStateConvertor(,) As RELAY_SWITCH_IMG_POSITION = {{RELAY_SWITCH_IMG_POSITION.SwitchDown, RELAY_SWITCH_IMG_POSITION.SwitchDown}, {RELAY_SWITCH_IMG_POSITION.SwitchCenter, RELAY_SWITCH_IMG_POSITION.SwitchUp}}


    ''When the user customizes the Switch and Sets it to Hand to On, we have to show it like this
    Public Shared RelaySwitchStateEmergencyConvertor(,) As RELAY_SWITCH_IMG_POSITION = {{RELAY_SWITCH_IMG_POSITION.SwitchDown, RELAY_SWITCH_IMG_POSITION.SwitchDown}, {RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchCenter}}
    ''' <summary>
    ''' Four positions: indexes 0 and 1 map to SwitchUp, and indexes 2 and 3 map to SwitchDown;
    ''' RelayWinchEvenSwitchStateConvertor holds the same sequence.
    ''' </summary>
    Public Shared RelayWinchOddSwitchStateConvertor() As RELAY_SWITCH_IMG_POSITION = {RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchDown, RELAY_SWITCH_IMG_POSITION.SwitchDown}
    Public Shared RelayWinchEvenSwitchStateConvertor() As RELAY_SWITCH_IMG_POSITION = {RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchDown, RELAY_SWITCH_IMG_POSITION.SwitchDown}

    ''' <summary>
    ''' A fixed en-US culture; False for useUserOverride keeps out the user's own regional
    ''' overrides, so values formatted with it read the same on every machine.
    ''' </summary>
    Private Shared defaultculture As New Globalization.CultureInfo("en-US", False)

    ''' <summary>
    ''' Initializes the logger.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub InitLogger(ByVal ForApp As String, ByVal RNBLVersion As String, ByVal DaysToArchiveLogs As Integer, Optional ByVal ActivateLogger As Boolean = True)
        Try
            ' Only the first call creates the logger; later calls with other arguments have no
            ' effect. If construction throws, or the logger is not activated, LogObj stays Nothing
            ' and every writer that checks it silently drops output.
            If LogObj Is Nothing AndAlso ActivateLogger Then
                ' The log file is named from ForApp, so "Server" gives "Server.Log" in LogsFolder,
                ' with archives under LogsFolder + "Archive" and the size cap MAX_LOG_FILE_SIZE.
                LogObj = New TeldaRo.cTeldaRo(ForApp & ".Log", LogsFolder, LogsFolder + "Archive", DBFolder, RNBLVersion, DaysToArchiveLogs, MAX_LOG_FILE_SIZE)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds one bracketed error line, sends it to the logger's error file and, when ErrTable is
    ''' given, to AddRowToErrorTable. Zero or empty arguments leave their part out. For example,
    ''' module "Comm", control_num 3 and log_str "timeout" give "[Date: t],[Module: Comm],,[House:
    ''' 3],,[timeout],"; the double commas appear because each part both starts and ends with one.
    ''' </summary>
    Public Shared Sub WriteErrorToFile(Optional ByVal module_nm As String = "", Optional ByVal func_nm As String = "", Optional ByVal control_num As Byte = 0,
                                       Optional ByVal table_number As Integer = 0, Optional ByVal log_str As String = "", Optional ByVal attempt As Integer = 0, Optional ShowMiliSec As Boolean = False,
                                       Optional ByVal debugModule As String = "", Optional ByRef ErrTable As System.Data.DataTable = Nothing, Optional ByVal ErrorCode As RNBL_ERRORS_CODES = RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM,
                                       Optional Language As LanguageCollection = Nothing, Optional ByVal isLogEvent As Boolean = False)
        ' With isLogEvent the error is also written to the log as an event.
        If isLogEvent Then WriteLoggerFile(module_nm, func_nm, control_num, table_number, log_str, attempt, True)

        ' With isLogEvent, the event goes through WriteLoggerFile with write_anyway True before
        ' this text is built, so it still passes that method's table and serial-port filters.
        Dim s_out As String = ""
        Dim msDiff As String = ""
        ' Milliseconds are not zero-padded, so 5 ms appears as ":5" after the clock time.
        If ShowMiliSec Then msDiff = ":" & Now.Millisecond.ToString

        Try
            s_out = s_out & "[Date: " & My.Computer.Clock.LocalTime & msDiff & "]"
            If module_nm <> "" Then
                s_out = s_out & ",[Module: " & module_nm & "],"
            End If
            If func_nm <> "" Then
                s_out = s_out & ",[Function: " & func_nm & "],"
            End If
            If control_num > 0 Then
                ' control_num is a Byte, so houses 1 to 255 are shown and 0 means no house.
                s_out = s_out & ",[House: " & control_num & "],"
            End If
            If table_number > 0 Then
                s_out = s_out & ",[Table: " & table_number & "],"
            End If
            s_out = s_out & ",[" & log_str & "],"
            If attempt > 0 Then
                s_out = s_out & ",[Attempt: " & attempt & "],"
            End If

            ' This inner Try stops a logger failure from skipping the ErrTable row below.
            Try
                If LogObj IsNot Nothing Then
                    LogObj.WriteErrorToFile(s_out, debugModule)
                End If
            Catch ex As Exception

            End Try

            ' ErrTable gets the same text meant for the log file, whether or not the logger call
            ' succeeded.
            If ErrTable IsNot Nothing Then
                AddRowToErrorTable(ErrTable, ErrorCode, Language, s_out)
            End If

        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Off until InitPerformanceLogger(True) runs. While False, both performance writers return at
    ''' once, so calls made before initialisation do not reach the manager.
    ''' </summary>
    Private Shared is_performance_logger_active As Boolean
    Private Shared m_objPerformanceDataManager As clsPerformanceDataManager

    Public Shared Sub WriteToPerformanceLog(Optional ByVal MenuId As String = Nothing, Optional ByVal CommandSizeInByte As String = Nothing, Optional ByVal ReceivedRequestFromUITime As String = Nothing, _
                                        Optional ByVal RequestStartProcessTime As String = Nothing, Optional ByVal TimeRequestSentToController As String = Nothing,
                                        Optional ByVal TimeResponseReceivedFromController As String = Nothing, Optional ByVal RequestDeliveredToUITime As String = Nothing,
                                        Optional ByVal CommandMenuId As String = Nothing, Optional ByVal RelatedObjectsCount As Integer = 0)
        If is_performance_logger_active = False Then Return
        m_objPerformanceDataManager.WriteData(MenuId, CommandSizeInByte, ReceivedRequestFromUITime, RequestStartProcessTime, TimeRequestSentToController, TimeResponseReceivedFromController, RequestDeliveredToUITime, CommandMenuId, RelatedObjectsCount)
    End Sub
    Public Shared Sub InitPerformanceLogger(ByVal IsLoggerActive As Boolean)
        is_performance_logger_active = IsLoggerActive
        If IsLoggerActive Then
            ' Only the first activating call creates the manager; later calls keep the same
            ' instance, and InitPerformanceLogger(False) stops writing without discarding it.
            m_objPerformanceDataManager = If(m_objPerformanceDataManager Is Nothing, New clsPerformanceDataManager, m_objPerformanceDataManager)
        End If
    End Sub
    Public Shared Sub WriteSystemLoadingActionToPerformanceLog(ActionName As String,
                                                               ActionStartTime As DateTime,
                                                               ActionEndTime As DateTime)
        If is_performance_logger_active = False Then Return
        m_objPerformanceDataManager.WriteSystemLoadingAction(ActionName, ActionStartTime, ActionEndTime)
    End Sub

    Public Shared Sub WriteErrorToSystemMessageFile(Optional ByVal tblName As String = "", Optional ByVal eventMsg As String = "", _
                                                 Optional ByVal errorMsg As String = "", Optional ByVal growthDay As Integer = 0, Optional ByVal controllerID As Integer = 0)
        ' An empty errorMsg is replaced by the pending ProtocolError text.
        If errorMsg = "" Then
            errorMsg = ProtocolError
        End If
        ' Without a logger (InitLogger not run, logger off, or its construction failed) nothing is
        ' written.
        If LogObj IsNot Nothing Then LogObj.WriteErrorToSystemMessageFile(tblName, eventMsg, errorMsg, growthDay, controllerID)
        ' ProtocolError is cleared after every call, written or not, so a pending protocol error
        ' is used by at most one message.
        ProtocolError = ""
    End Sub
    ''' <summary>
    ''' Handle ResetLog
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ResetLog()
        Try
            ' Before InitLogger, or with logging off, LogObj is Nothing; the resulting
            ' NullReferenceException is caught, so the call does nothing.
            LogObj.ResetLogger()
        Catch
        End Try
    End Sub
    Public Shared Sub SaveDataForMellemex()
        ' The path is relative to the application's own folder, and the archive folder is created
        ' on first use.
        Dim path As String = My.Application.Info.DirectoryPath & "\VelvonoNet_History\Archive_Mellemex"
        If Not My.Computer.FileSystem.DirectoryExists(path) Then
            My.Computer.FileSystem.CreateDirectory(path)
        End If
        Dim DirExcInfo As New DirectoryInfo(path)
        ' Every .xml file in the archive folder counts toward the next number, whatever its name.
        Dim fil() As FileInfo = DirExcInfo.GetFiles("*.xml")
        ' When the source EfficeincyDB.xml does not exist, nothing is copied.
        If File.Exists(My.Application.Info.DirectoryPath & "\VelvonoNet_History\EfficeincyDB.xml") Then
            ' The new number starts at the file count plus one, so with 3 files present the copy is
            ' named EfficeincyDB_4.xml. If that name is taken, the number moves up to the next free
            ' one.
            Dim num As Integer = fil.Length + 1
            While File.Exists(path & "\EfficeincyDB" & "_" & num.ToString & ".xml")
                num += 1
            End While
            ' The loop above has already picked a name no file uses, so this copy, which does not
            ' overwrite, never meets an existing target.
            My.Computer.FileSystem.CopyFile(My.Application.Info.DirectoryPath & "\VelvonoNet_History\EfficeincyDB.xml", path & "\EfficeincyDB" & "_" & num.ToString & ".xml")
        End If
    End Sub

    ''' <summary>
    ''' Formats one information line and hands it to the logger under a lock shared by all threads.
    ''' Lines about table 2 or 121, and lines from serial pin-change handlers unless
    ''' show_serial_comm_event_handler_in_logger is set, are dropped before any formatting.
    ''' </summary>
    Public Shared Sub WriteLoggerFile(Optional ByVal module_nm As String = "", Optional ByVal func_nm As String = "", Optional ByVal control_num As Byte = 0, Optional ByVal table_number As Integer = 0, _
                                      Optional ByVal log_str As String = "", Optional ByVal attempt As Integer = 0, Optional ByVal write_anyway As Boolean = False, Optional ShowMiliSec As Boolean = False, _
                                      Optional ByVal debugModule As String = "", Optional ByVal WriteToDebugModuleOnly As Boolean = False, Optional ByVal EmphasisMsg As Boolean = False,
                                      Optional ByVal controllerTime As String = "", Optional ByVal LogProcess As Boolean = False,
                                      Optional ByVal description As String = Nothing, Optional ByVal isImportantMessage As Boolean = False)
        ' The engine names the text description and the write switch isImportantMessage.
        If description IsNot Nothing Then log_str = description
        If isImportantMessage Then write_anyway = True
        ' Callers in other parts pass their process's log switch as LogProcess, and only ever set
        ' it together with write_anyway, which alone decides whether the line is written.

        If table_number = 2 Or log_str.ToLower.Contains(" table 2 ") Then Return

        If table_number = 121 Or log_str.ToLower.Contains(" table 121 ") Then Return

        If show_serial_comm_event_handler_in_logger = False Then
            If func_nm.Contains("SerialComm_PinChanged") Then
                Return
            End If
        End If

        ' Holding the lock while a line is built and written keeps lines from different threads
        ' whole and in sequence, and keeps concurrent Add calls off the thread list.
        SyncLock m_loggedManagedThreadIDs 'During System Loading we Can Log From multi-threads so this wraps it up and We Lock it
            Dim sb_out As New Text.StringBuilder

            ' The first line a managed thread logs gets a header with its thread ID and current
            ' call stack. The thread is recorded even when LogObj is Nothing or the logger skips
            ' the line, so that header can be lost.
            If m_loggedManagedThreadIDs.Contains(Thread.CurrentThread.ManagedThreadId) = False Then
                m_loggedManagedThreadIDs.Add(Thread.CurrentThread.ManagedThreadId)
                sb_out.Append($"[LogThreadFunc: ManagedThreadID: {Thread.CurrentThread.ManagedThreadId}]")
                ' In the stack text, "exception" becomes "exXception", "error" becomes "err^^or"
                ' and " at " becomes "@". The replacements are case-sensitive, so "Exception"
                ' stays as it is.
                sb_out.Append($"{vbNewLine}[CALLSTACK: {New StackTrace().ToString.Replace("exception", "exXception").Replace("error", "err^^or").Replace(" at ", "@")}]{vbNewLine}{vbNewLine}")
            End If
            sb_out.Append("(INFO) ")
            Try
                ' A run of twenty asterisks anywhere in log_str makes the line go out as is, after
                ' only the "(INFO) " prefix, with no time, IDs or fields.
                If log_str.Contains("********************") = False Then 'Log lines with "**********" behave differntly. SO - Do not add time and thread ID.
                    ' Local time uses the pattern yyyyMMdd HHmmss.fff, so 1:45:01.25 pm shows its
                    ' time part as 134501.250.
                    sb_out.Append(DateTime.Now.ToString("yyyyMMdd HHmmss.fff"))
                    If controllerTime <> "" Then
                        sb_out.Append($",[Controller Time: {controllerTime}]")
                    End If
                    ' Process ID and managed thread ID appear together, for example
                    ' "(pid:1200/7)".
                    sb_out.Append($" (pid:{Process.GetCurrentProcess.Id}/{Thread.CurrentThread.ManagedThreadId})")
                    If module_nm <> "" Then
                        sb_out.Append($",[Module: {module_nm}]")
                    End If
                    If func_nm <> "" Then
                        sb_out.Append($",[Function: {func_nm}]")
                    End If
                    If control_num > 0 Then
                        sb_out.Append($",[House: {control_num}]")
                    End If
                    If table_number > 0 Then
                        sb_out.Append($",[Table: {IIf(table_number = 0, "", table_number)}]")
                    End If
                    ' Unlike in WriteErrorToFile, the text follows ", " without brackets.
                    sb_out.Append($", {log_str}")
                    If attempt > 0 Then
                        sb_out.Append($",[Attempt: {attempt}]")
                    End If
                Else
                    sb_out.Append(log_str)
                End If

                ' The finished line, including any thread header, is wrapped between two frame
                ' lines, giving newline, tab, frame, newline, tab, text, newline, tab, frame,
                ' newline.
                If EmphasisMsg Then
                    Dim lineFrame As String = "**************************************************************************************"
                    Dim textToEmphasize As String = sb_out.ToString()
                    sb_out = New Text.StringBuilder()
                    sb_out.AppendFormat("{0}{1}{2}{0}{1}{3}{0}{1}{2}{0}", vbNewLine, vbTab, lineFrame, textToEmphasize)
                End If

                ' Without a logger, the line formatted above is discarded. With one, the logger
                ' decides from write_anyway whether the line is written.
                If LogObj IsNot Nothing Then
                    LogObj.WriteLoggerFile(sb_out.ToString, write_anyway, debugModule, WriteToDebugModuleOnly)
                End If
            Catch ex As Exception
                ' Formatting or logger errors go only to the debug output; the caller never sees
                ' them.
                Debug.WriteLine(ex.ToString())
            End Try
        End SyncLock

    End Sub

    ''' <summary>
    ''' Renders tbl as text: a header of centred column names, a row of "=", one line per data row
    ''' with cells joined by col_seperator, then a closing "=" line and a blank line. The result
    ''' replaces whatever tbl_str held.
    ''' </summary>
    Public Shared Sub ConvertFastHistoryDBTableToString(ByVal tbl As DataTable, ByRef tbl_str As String, Optional ByVal col_seperator As Char = "|"c)

        Dim row_ind As Integer
        Dim col_ind As Integer
        Dim space_size As Integer

        Dim tmp_col As String = ""
        Dim tmp_row As String = ""
        Dim start_spc As String = ""
        Dim end_spc As String = ""
        Dim header_line As String = ""

        tbl_str = ""

        Dim max_col_size As Int16 = 0
        max_col_size = CalcLongestColumnNameSize(tbl.Columns)
        ' Every column gets the same width, the longest column name plus 6; with the names "Id"
        ' and "Value", the width is 11.
        max_col_size = max_col_size + 6

        For col_ind = 0 To tbl.Columns.Count - 1
            space_size = max_col_size - tbl.Columns(col_ind).ColumnName.Length
            ' Continuing the example, "Id" leaves 9 spaces, split 5 before and 4 after, and
            ' "Value" leaves 6, split 3 and 3.
            GetStartAndEndColumnSpace(space_size, start_spc, end_spc)
            tmp_col = start_spc + tbl.Columns(col_ind).ColumnName + end_spc
            If tmp_row <> "" Then tmp_row = tmp_row & col_seperator
            tmp_row = tmp_row & tmp_col
        Next

        tbl_str = tbl_str + tmp_row + vbCrLf
        tmp_row = ""

        ' At this point tbl_str holds the header row plus its vbCrLf, so the "=" line is two
        ' characters longer than the header: two 11-wide columns and one separator give 23 + 2 =
        ' 25. The bound is converted to Short, so a header of more than 32768 characters throws
        ' OverflowException.
        For line_ind As Int16 = 0 To CShort(tbl_str.Length - 1)
            tmp_row = tmp_row & "="
            ' header_line keeps the same count of "=" for the closing line at the end.
            header_line = header_line & "="
        Next
        tbl_str = tbl_str + tmp_row + vbCrLf

        For row_ind = 0 To tbl.Rows.Count - 1
            tmp_row = ""
            For col_ind = 0 To tbl.Columns.Count - 1
                ' DBNull and empty cells become a full width of spaces, so the columns stay
                ' aligned.
                If Not tbl.Rows(row_ind).Item(col_ind) Is DBNull.Value Then
                    If Not tbl.Rows(row_ind).Item(col_ind).ToString = "" Then
                        space_size = max_col_size - tbl.Rows(row_ind).Item(col_ind).ToString.Length
                        end_spc = ""
                        start_spc = ""
                        ' A value longer than the longest column name leaves fewer than 6 spaces.
                        ' It is cut to width minus 6 characters, with three spaces on each side,
                        ' so at width 11 "Temperature" becomes "   Tempe   ". A value exactly
                        ' width minus 6 long is centred normally.
                        If space_size < 6 Then
                            tmp_col = "   " & tbl.Rows(row_ind).Item(col_ind).ToString.Substring(0, max_col_size - 6) & "   "
                        Else
                            GetStartAndEndColumnSpace(space_size, start_spc, end_spc)
                            tmp_col = start_spc + tbl.Rows(row_ind).Item(col_ind).ToString + end_spc
                        End If
                    Else
                        tmp_col = ""
                        For ind = 1 To max_col_size
                            tmp_col = tmp_col + " "
                        Next
                    End If
                Else
                    tmp_col = ""
                    For ind = 1 To max_col_size
                        tmp_col = tmp_col + " "
                    Next
                End If
                If tmp_row <> "" Then tmp_row = tmp_row & col_seperator
                tmp_row = tmp_row & tmp_col
            Next
            tbl_str = tbl_str + tmp_row + vbCrLf
        Next

        tbl_str = tbl_str + header_line + vbCrLf + vbCrLf

    End Sub

    ''' <summary>
    ''' Splits TotalSpaceLength into two equal halves; an odd count puts the extra space at the
    ''' start, so 9 gives 5 and 4. Zero or a negative even count gives two empty strings, while a
    ''' negative odd count still gives the start a single space.
    ''' </summary>
    Public Shared Sub GetStartAndEndColumnSpace(ByVal TotalSpaceLength As Integer, ByRef start_spaces As String, ByRef end_spaces As String)
        start_spaces = ""
        end_spaces = ""
        If TotalSpaceLength Mod 2 = 0 Then
            Dim space_size As Integer
            space_size = TotalSpaceLength / 2
            For ind = 1 To space_size
                start_spaces = start_spaces & " "
                end_spaces = end_spaces & " "
            Next
        Else
            Dim space_size As Integer
            space_size = TotalSpaceLength \ 2
            For ind = 1 To space_size
                start_spaces = start_spaces & " "
                end_spaces = end_spaces & " "
            Next
            start_spaces = start_spaces & " "
        End If
    End Sub

    ''' <summary>
    ''' Returns the length of the longest ColumnName, or 0 when there are no columns, in which case
    ''' the caller's width becomes 6.
    ''' </summary>
    Private Shared Function CalcLongestColumnNameSize(ByVal Cols As DataColumnCollection) As Integer
        Dim col As Integer
        Dim size As Int16 = 0
        For col = 0 To Cols.Count - 1
            If Cols(col).ColumnName.Length > size Then size = Cols(col).ColumnName.Length
        Next

        Return size

    End Function

#Region "Set Test Data."
    Private Shared update_buffer_with_main_Screen_data As Boolean = True
    Private Shared keep_update_buffer_with_main_Screen_data As Boolean = True
#End Region

    Private Shared History_cnt As UInteger = 1
#Region "Get Software version from Host."
    Private Shared VersionPartIndex() As Byte = {0, 2, 4}
#End Region

    ' Static randomer
    Private Shared m_objRandomer As New Random

    ''' <summary>
    ''' Standard Win32 system cursor IDs (IDC_ARROW is 32512); SetSystemCursor takes one of these as
    ''' id to choose which system cursor to replace.
    ''' </summary>
    Private Const IDC_APPSTARTING As UInteger = 32650
    Private Const IDC_ARROW As UInteger = 32512
    Private Const IDC_HAND As UInteger = 32649
    Private Const IDC_CROSS As UInteger = 32515
    Private Const IDC_HELP As UInteger = 32651
    Private Const IDC_IBEAM As UInteger = 32513
    Private Const IDC_NO As UInteger = 32648
    Private Const IDC_SIZEALL As UInteger = 32646
    Private Const IDC_SIZENESW As UInteger = 32643
    Private Const IDC_SIZENS As UInteger = 32645
    Private Const IDC_SIZENWSE As UInteger = 32642
    Private Const IDC_SIZEWE As UInteger = 32644
    Private Const IDC_UP As UInteger = 32516
    Private Const IDC_WAIT As UInteger = 32514

    ''' <summary>
    ''' The user32 SetSystemCursor call replaces the system cursor identified by id with the given
    ''' cursor handle; the system then destroys that handle itself, so it must not be reused.
    ''' </summary>
    Private Declare Function SetSystemCursor Lib "user32.dll" (ByVal hCursor As IntPtr,
                                                               ByVal id As Integer) As Boolean

    ''' <summary>
    ''' Bound to the ANSI LoadCursorFromFileA export, this returns a cursor handle read from a .cur
    ''' or .ani file, or a zero IntPtr when loading fails.
    ''' </summary>
    Private Declare Function LoadCursorFromFile Lib "user32.dll" Alias "LoadCursorFromFileA" (ByVal lpFileName As String) As IntPtr

    Private Shared SavedCursor As Icon

End Class
