/*
 * Static helpers shared across the application. They cover a text logger and error log that send
 * formatted lines to one cTeldaRo instance, and the formatting and parsing of strings, dates and
 * times. They also convert units for display, decode values from byte buffers, export main-screen
 * grids to CSV, and read and write XML files that hold per-controller settings and memory tables.
 * Several helpers share static state: LogObj must be created by InitLogger before log calls write
 * anything, and the performance logger needs InitPerformanceLogger(true) first. The array-search
 * predicates read mSearchedValue, which RelayIndex, ArraysAlike and row_is_combo set just before
 * handing the predicate to an Array or List search. The setting-file methods depend on one layout:
 * AddControllerToSettingFile writes Controller elements whose ID and attribute order the read and
 * compare methods expect, and WriteValueToDataTag adds Table children that ReadDataTagValue later
 * finds by command number and version.
 */
using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Xml.Linq;
using System.Xml.XPath;
using System.Globalization;
using System.Collections;
using System.Linq;
using Microsoft.VisualBasic;
using System.Data;
using System.Windows.Forms;
using System.Diagnostics;
using TeldaRo;
using System.Collections.Generic;
using System.Xml;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic.FileIO;
using DalnoMex;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Xml.Serialization;
using FileSystem = Microsoft.VisualBasic.FileIO.FileSystem;
using SearchOption = Microsoft.VisualBasic.FileIO.SearchOption;

namespace DalnoMex
{
    /// <summary>
    /// GetUpFolder and RainConvertView are instance methods and need a Utilities object; every
    /// other member here is static and is used through the class name.
    /// </summary>
    public class Utilities
    {
        /// <summary>
        /// Text keys of the MDT field-definition vocabulary; other code uses these strings as
        /// column or attribute names.
        /// </summary>
        public const string MDT_DEVICE_STRING = "Device";
        public const string MDT_WATER_STRING = "Water";
        public const string MDT_SEPERATOR = "_";
        public const string MDT_FIELD = "FieldName";
        public const string MDT_COMMANDID = "CommandID";
        public const string MDT_DATATYPE = "DataType";
        public const string MDT_FIELDTYPE = "FieldType";
        public const string MDT_UNITTYPE = "UnitType";
        public const string MDT_MINVAL = "MinValue";
        public const string MDT_MAXVAL = "MaxValue";
        public const string MDT_COLUMN_FROM = "FromCol";
        public const string MDT_COLUMN_TO = "ToCol";
        public const string MDT_ROW_FROM = "FromRow";
        public const string MDT_ROW_TO = "ToRow";
        public const string MDT_COLUMN_HEADER = "HeaderText";
        public const string MDT_COLUMN_HEADER_MOBILE = "MobileHeaderText";
        public const string MDT_CAPTION_TEXT = "CaptionText";
        public const string MDT_GROUPNAME = "GroupName";
        public const string MDT_COMBOVALUES = "ListOfValues";
        public const string MDT_VISIBLEINDEX = "VisibleIndex";
        public const string MDT_LANGKEY = "LangKey";
        /// <summary>
        /// Holds the same text as MDT_VISIBLEINDEX, so either constant addresses the same key.
        /// </summary>
        public const string MDT_VISIBLE_INDEX = "VisibleIndex";
        public const string MDT_TEMPLATE = "Template";
        public const string MDT_IS_FILTER = "IsFilter";
        public const string MDT_IS_READ_ONLY_CONDITION = "ReadOnlyCondition";
        public const string MDT_FILTERS = "Filters";
        public const string MDT_CONTAINER_ID = "ContainerID";
        public const string UNITTYPE_DEVICE = "UT_DEVICEID";
        public const string INDICATOR_FUNCTION = "Function";
        public const string INDICATOR_NUMBER = "Number";
        public const string INDICATOR_IOTYPE = "IOType";
        public const string NONE_LANGUAGE_KEY = "NONE_KEY";

        #region NEW Functions and Parameters
                
        /// <summary>
        /// Characters used by RemoveCSVAddedQuotationMarks: a field is trimmed of SIGN_QUOTEMARK
        /// only when it contains SIGN_COMMA.
        /// </summary>
        public static char SIGN_QUOTEMARK = '\"';
        public static char SIGN_COMMA = ',';        
        #endregion


        #region Constants
        public static bool LoggerActive = false;       
        
        private static string LoggerFileName = modConsts.LogsFolder + My.MyApplication.Application.Info.ProductName + ".Log";
        private static string Archive = modConsts.LogsFolder + "\\Archive";
        /// <summary>
        /// Passed to the cTeldaRo constructor in InitLogger as the size limit for one log file.
        /// </summary>
        private const long MAX_LOG_FILE_SIZE = 5000000;
        /// <summary>
        /// Backing list for SearchedValueParams; the property setter swaps the whole list under
        /// syncLockObj.
        /// </summary>
        private static List<object> mSearchedValueParams = new List<object>();
        public static DataSet DEMO_Data = new DataSet();
        public static bool show_serial_comm_event_handler_in_logger;
        private static uint History_cnt = 1;
        public static bool InDemoMode = false;
        public static int NOT_CONNECTED_IO = 0xFFFF00;
        /// <summary>
        /// Lock object for the ProtocolError, SearchedValue and SearchedValueParams setters; the
        /// getters read without it.
        /// </summary>
        private static readonly object syncLockObj = new object();
        /// <summary>
        /// Lang values read once; Load_International_Msg walks them to pick each language's column
        /// out of a tab-separated line.
        /// </summary>
        private static readonly Lang[] m_arrLanguages = (Lang[])Enum.GetValues(typeof(Lang));
        /// <summary>
        /// en-US with user overrides turned off (the false argument), so the one-argument
        /// StringToCapitalFirstLetters title-cases the same way whatever the machine's regional
        /// settings are.
        /// </summary>
        private static readonly CultureInfo defaultculture = new CultureInfo("en-US", false);
        /// <summary>
        /// Alarm texts loaded from Alarm.csv on first use by GetAlarmMessage; LoadAlarmsFile clears
        /// the field again if loading throws, so the next call retries.
        /// </summary>
        private static MyCol m_objAlarmLanguage;

        /// <summary>
        /// Controller-type groups tested with Contains: IsPLatinumFamily checks ALL_PLATINUMS,
        /// while IsACFamily and GetControllerCommandsData check ALL_AC.
        /// </summary>
        public static List<ControllerType> ALL_PLATINUMS = new List<ControllerType>(new ControllerType[] { ControllerType.PLATINUM_PLUS, ControllerType.PLATINUM_PRO, ControllerType.PLATINUM_PIGS, ControllerType.PLATINUM_PLUS_LAYERS_PRECISION, ControllerType.PLATINUM_PLUS_BREEDER_PRECISION, ControllerType.PLATINUM_PLUS_BREEDER_STANDARD, ControllerType.PLATINUM_PLUS_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_BROILER_STANDARD });
        public static List<ControllerType> ALL_PP_BROILER = new List<ControllerType>(new ControllerType[] { ControllerType.PLATINUM_PLUS, ControllerType.PLATINUM_PRO, ControllerType.PLATINUM_PLUS_LAYERS_PRECISION, ControllerType.PLATINUM_PLUS_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_BROILER_STANDARD });
        public static List<ControllerType> ALL_PP_BREEDER = new List<ControllerType>(new ControllerType[] { ControllerType.PLATINUM_PLUS_BREEDER_PRECISION, ControllerType.PLATINUM_PLUS_BREEDER_STANDARD });
        public static LinkedList<ControllerType> ALL_AC = new LinkedList<ControllerType>(new ControllerType[] { ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDER, ControllerType.AC2000_BROILER, ControllerType.AC2000_HP_BROILER, ControllerType.AC2000_PLUS_BREEDER, ControllerType.AC2000_PLUS_PIG, ControllerType.AC2000_PIG, ControllerType.AC2000_PLUS_BROILER });

        /// <summary>
        /// Two-by-two lookups from a pair of relay state indexes to a switch image. Row 0 gives
        /// SwitchDown in both tables; in row 1, [1,0] gives SwitchCenter and [1,1] gives SwitchUp
        /// here, and the emergency table swaps those two results.
        /// </summary>
        public static RELAY_SWITCH_IMG_POSITION[,] RelaySwitchStateConvertor = new RELAY_SWITCH_IMG_POSITION[,] { { RELAY_SWITCH_IMG_POSITION.SwitchDown, RELAY_SWITCH_IMG_POSITION.SwitchDown }, { RELAY_SWITCH_IMG_POSITION.SwitchCenter, RELAY_SWITCH_IMG_POSITION.SwitchUp } };
        public static RELAY_SWITCH_IMG_POSITION[,] RelaySwitchStateEmergencyConvertor = new RELAY_SWITCH_IMG_POSITION[,] { { RELAY_SWITCH_IMG_POSITION.SwitchDown, RELAY_SWITCH_IMG_POSITION.SwitchDown }, { RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchCenter } };
        /// <summary>
        /// Four-entry lookups for winch relays: indexes 0 and 1 give SwitchUp and indexes 2 and 3
        /// give SwitchDown in both the odd and the even table.
        /// </summary>
        public static RELAY_SWITCH_IMG_POSITION[] RelayWinchOddSwitchStateConvertor = new RELAY_SWITCH_IMG_POSITION[] { RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchDown, RELAY_SWITCH_IMG_POSITION.SwitchDown };
        public static RELAY_SWITCH_IMG_POSITION[] RelayWinchEvenSwitchStateConvertor = new RELAY_SWITCH_IMG_POSITION[] { RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchUp, RELAY_SWITCH_IMG_POSITION.SwitchDown, RELAY_SWITCH_IMG_POSITION.SwitchDown };
        #endregion

        #region Enums
        public enum CONTROLLER_SWITCH_MODE : byte
        {
            AUTO = 0,
            MANUAL = 1,
        }
        public enum CursorType : int
        {
            BusyCursor = 0,
            ArrowCursor = 1,
            DefaultCursor = 2,
        }
        public enum RELAY_SWITCH_IMG_POSITION : byte
        {
            SwitchUp = 0,
            SwitchCenter = 1,
            SwitchDown = 2,
        }
        public enum RuntimeMode : int
        {
            Normal = 0,
            Design = 1,
        }
        /// <summary>
        /// Positions in the attribute list of a Controller element.
        /// CheckSettingSelectedControllerInfo indexes the @* node list with these values, which
        /// matches the order in which AddControllerToSettingFile sets ID, Type, House,
        /// Major_Version, Minor_Version and Revision_Version.
        /// </summary>
        public enum SettingAttribute : byte
        {
            ID = 0,
            Type = 1,
            House = 2,
            Major_Version = 3,
            Minor_Version = 4,
            Revision_Version = 5,
        }
        public enum TransportDevices : int
        {
            None = 0,
            Serial = 1,
            Modem = 2,
            Internet = 3,
            Demo = 4,
            OffLine = 5,
        }
        #endregion


        #region "Logs"
        /// <summary>
        /// Single logger shared by every logging method; it is null until InitLogger succeeds and
        /// again after CloseLogger, and the writers either test for null or swallow the resulting
        /// exception.
        /// </summary>
        private static TeldaRo.cTeldaRo LogObj;
        /// <summary>
        /// Builds the logger for ForApp.Log in the logs folder, with an Archive subfolder, the DB
        /// folder, the version text, the archive age in days and MAX_LOG_FILE_SIZE. If construction
        /// throws, the exception is swallowed and LogObj keeps its previous value, so later log
        /// calls do nothing or fail quietly.
        /// </summary>
        public static void InitLogger(string ForApp, string RNBLVersion, int DaysToArchiveLogs)
        {
            try
            {
                LogObj = new cTeldaRo(ForApp + ".Log", modConsts.LogsFolder, modConsts.LogsFolder + "Archive", modConsts.DBFolder, RNBLVersion, DaysToArchiveLogs, MAX_LOG_FILE_SIZE);
            }
            catch (Exception ex)
            {

            }
        }
        /// <summary>
        /// Drops the logger reference only; nothing is flushed or disposed here, and later writes
        /// fall into their own catch blocks.
        /// </summary>
        public static void CloseLogger()
        {
            LogObj = null;
        }
        /// <summary>
        /// Turns the logger's ActivateLogger flag on or off and marks the change with a banner
        /// line. The banner contains a run of asterisks, so WriteLoggerFile writes it verbatim,
        /// without the date and module prefix. Does nothing when InitLogger has not created a
        /// logger.
        /// </summary>
        public static void StartStopLogger(bool start_stop = true)
        {
            if (LogObj == null)
                return;
            LogObj.ActivateLogger = start_stop;
            if (start_stop)
            {
                WriteLoggerFile("", "", 0, 0, "************** START LOGGER (" + curr_time_mili_resolution() + ") **************", 0, false, false, "", false, false);
            }
            else
            {
                WriteLoggerFile("", "", 0, 0, "************** STOP LOGGER **************", 0, false, false, "", false, false);
            }
        }
        /// <summary>
        /// Writes three banner lines around the exit reason, which is upper-cased and followed by
        /// the current time. write_anyway is true here and is passed on to the logger's own write
        /// call.
        /// </summary>
        public static void LogApplicationExit(string ButtonOrMenu)
        {
            WriteLoggerFile("", "", 0, 0, "\t*************************************************************************************" , 0, true, false, "", false, false); 
            WriteLoggerFile("", "", 0, 0, "\t********************   APPLICATION EXIT by:" + ButtonOrMenu.ToUpper() + "(" + curr_time_mili_resolution() + ")  ********************", 0, true, false, "", false, false); 
            WriteLoggerFile("", "", 0, 0, "\t*************************************************************************************", 0, true, false, "", false, false); 
        }

        static bool update_buffer_with_main_Screen_data = true;
        static  bool keep_update_buffer_with_main_Screen_data = true;
        /// <summary>
        /// Disabling clears only the keep flag and leaves update_buffer_with_main_Screen_data as it
        /// was; enabling sets both flags to true.
        /// </summary>
        public static void EnableDisableSavingMainScreenToBuffer(bool enable_disable = false)
        {
            keep_update_buffer_with_main_Screen_data = enable_disable;
            if (enable_disable)
            {
                update_buffer_with_main_Screen_data = enable_disable;
            }
        }
        /// <summary>
        /// This overload and the shorter ones below fill the missing arguments with empty text,
        /// zero, false, ERROR_GENERAL_PROGRAM, a null error table and a null language, then call
        /// the eleven-argument version.
        /// </summary>
        public static void WriteErrorToFile(string module_nm, string func_nm, byte control_num, int table_number, string log_str, int attempt, bool ShowMiliSec, string debugModule, ref DataTable ErrTable, RNBL_ERRORS_CODES ErrorCode)
        {
            WriteErrorToFile(module_nm, func_nm, control_num, table_number, log_str, attempt, ShowMiliSec, debugModule, ref ErrTable, ErrorCode, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm, string func_nm, byte control_num, int table_number, string log_str, int attempt, bool ShowMiliSec, string debugModule, ref DataTable ErrTable)
        {
            WriteErrorToFile(module_nm, func_nm, control_num, table_number, log_str, attempt, ShowMiliSec, debugModule, ref ErrTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm, string func_nm, byte control_num, int table_number, string log_str, int attempt, bool ShowMiliSec, string debugModule)
        {             
            // A fresh null table is passed by ref because the full overload needs a variable;
            // while it is null, no error row is added.
            DataTable errTable = null; 
            WriteErrorToFile(module_nm, func_nm, control_num, table_number, log_str, attempt, ShowMiliSec, debugModule, ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm, string func_nm, byte control_num, int table_number, string log_str, int attempt, bool ShowMiliSec)
        {
            DataTable errTable = null;
            WriteErrorToFile(module_nm, func_nm, control_num, table_number, log_str, attempt, ShowMiliSec, "", ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm, string func_nm, byte control_num, int table_number, string log_str, int attempt)
        {
            DataTable errTable = null;
            WriteErrorToFile(module_nm, func_nm, control_num, table_number, log_str, attempt, false, "", ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm, string func_nm, byte control_num, int table_number, string log_str)
        {
            DataTable errTable = null;
            WriteErrorToFile(module_nm, func_nm, control_num, table_number, log_str, 0, false, "", ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm, string func_nm, byte control_num, int table_number)
        {
            DataTable errTable = null;
            WriteErrorToFile(module_nm, func_nm, control_num, table_number, "", 0, false, "", ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm, string func_nm, byte control_num)
        {
            DataTable errTable = null;
            WriteErrorToFile(module_nm, func_nm, control_num, 0, "", 0, false, "", ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm, string func_nm)
        {
            DataTable errTable = null;
            WriteErrorToFile(module_nm, func_nm, 0, 0, "", 0, false, "", ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm, string func_nm, string log_str)
        {
            DataTable errTable = null;
            WriteErrorToFile(module_nm, func_nm, 0, 0, log_str, 0, false, "", ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile(string module_nm)
        {
            DataTable errTable = null;
            WriteErrorToFile(module_nm, "", 0, 0, "", 0, false, "", ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        public static void WriteErrorToFile()
        {
            DataTable errTable = null;
            WriteErrorToFile("", "", 0, 0, "", 0, false, "", ref errTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, (LanguageCollection)null);
        }
        /// <summary>
        /// Builds one line such as [Date: ...],[Module: M],,[Function: F],,[House: 3],,[text],
        /// where each optional part appears only when non-empty or above zero. The line goes to the
        /// logger and, when ErrTable is given, also into a row through AddRowToErrorTable. Logger
        /// and table failures are swallowed in separate blocks, so a failing logger still lets the
        /// table row be added.
        /// </summary>
        public static void WriteErrorToFile(string module_nm, string func_nm, byte control_num, int table_number, string log_str, int attempt, bool ShowMiliSec, string debugModule, ref DataTable ErrTable, RNBL_ERRORS_CODES ErrorCode, LanguageCollection Language)
        {
            string v_str_msg = "";
            string miliSec = "";
            // Milliseconds are appended to the date text without padding, so 7 ms shows as :7.
            if (ShowMiliSec)
                miliSec = ":" + System.DateTime.Now.Millisecond;
            // With a language collection, log_str is prefixed with the English text stored under
            // the ErrorCode name. This lookup sits outside the try blocks, so a failing lookup
            // reaches the caller.
            if (Language != null)
                log_str = Language[ErrorCode.ToString(), Lang.ENGLISH].ToString() + ":" + Environment.NewLine + log_str;            
            
            try
            {
                v_str_msg = v_str_msg + "[Date: " + System.DateTime.Now + miliSec + "]";
                if (!string.IsNullOrEmpty(module_nm))
                    v_str_msg = v_str_msg + ",[Module: " + module_nm + "],";
                if (!string.IsNullOrEmpty(func_nm))
                    v_str_msg = v_str_msg + ",[Function: " + func_nm + "],";
                if (control_num > 0)
                    v_str_msg = v_str_msg + ",[House: " + control_num + "],";
                if (table_number > 0)
                    v_str_msg = v_str_msg + ",[Table: " + table_number + "],";
                // log_str is bracketed even when empty, so every line has at least the date part
                // and a [] part.
                v_str_msg = v_str_msg + ",[" + log_str + "],";
                if (attempt > 0)
                    v_str_msg = v_str_msg + ",[Attempt: " + attempt + "],";

                try
                {
                    if (LogObj != null)
                    {
                        LogObj.WriteErrorToFile(v_str_msg, debugModule);
                    }
                }
                catch (Exception Ex)
                { 
                }

                if (ErrTable != null)
                {
                    AddRowToErrorTable(ref ErrTable, ErrorCode, Language, v_str_msg);
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Created once by InitPerformanceLogger(true) and reused on later calls; the active flag
        /// gates every write.
        /// </summary>
        static clsPerformanceDataManager m_objPerformanceDataManager;
        static bool is_performance_logger_active;
        /// <summary>
        /// Forwards the timing, size and count fields to the performance data manager. It returns
        /// at once unless InitPerformanceLogger(true) has run, which also keeps the manager from
        /// being used while it is still null.
        /// </summary>
        public static void WriteToPerformanceLog(string MenuId = null, string CommandSizeInByte = null, string ReceivedRequestFromUITime = null
                                                , string RequestStartProcessTime = null
                                                , string TimeRequestSentToController = null
                                                , string TimeResponseReceivedFromController = null
                                                , string RequestDeliveredToUITime = null
                                                , string CommandMenuId = null
                                                , int RelatedObjectsCount = 0 )
        {
            if (!is_performance_logger_active) //not activated 
                return;

            m_objPerformanceDataManager.WriteData(MenuId, CommandSizeInByte, ReceivedRequestFromUITime
                                                    , RequestStartProcessTime, TimeRequestSentToController, TimeResponseReceivedFromController, RequestDeliveredToUITime
                                                    , CommandMenuId , RelatedObjectsCount);
        }
        /// <summary>
        /// Sets the active flag on every call but creates the manager only on the first activation;
        /// calling with false later stops writes without discarding the manager.
        /// </summary>
        public static void InitPerformanceLogger(bool IsLoggerActive)
        {
            is_performance_logger_active = IsLoggerActive;

            if (IsLoggerActive)
            {
                m_objPerformanceDataManager = m_objPerformanceDataManager == null ? new clsPerformanceDataManager() : m_objPerformanceDataManager;
            }
        }
        /// <summary>
        /// Same gate as WriteToPerformanceLog, for one named loading step with its start and end
        /// times.
        /// </summary>
        public static void WriteSystemLoadingActionToPerformanceLog(string ActionName, DateTime ActionStartTime, DateTime ActionEndTime)
        {
            if (!is_performance_logger_active) //not activated 
                return;
            m_objPerformanceDataManager.WriteSystemLoadingAction(ActionName, ActionStartTime, ActionEndTime);
        }
        /// <summary>
        /// An empty errorMsg falls back to the pending ProtocolError text. ProtocolError is cleared
        /// afterwards even when there is no logger, so a stored protocol error is consumed by one
        /// call.
        /// </summary>
        public static void WriteErrorToSystemMessageFile(string tblName = "", string eventMsg = "", string errorMsg = "", int growthDay = 0, int controllerID = 0)
        {            
            if (string.IsNullOrEmpty(errorMsg))
            {
                errorMsg = ProtocolError;
            }
            LogObj?.WriteErrorToSystemMessageFile(tblName, eventMsg, errorMsg, growthDay, controllerID);
            ProtocolError = "";
        }
        /// <summary>
        /// Asks the logger to reset; when there is no logger, the null reference this raises is
        /// swallowed by the empty catch.
        /// </summary>
        public static void ResetLog()
        {
            try
            {
                LogObj.ResetLogger();
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Writes an info line through the logger. Messages about table 2 or table 121, given by
        /// number or by the text ' table 2 ' or ' table 121 ' in log_str, are dropped, as are
        /// SerialComm_PinChanged events unless show_serial_comm_event_handler_in_logger is set.
        /// log_str and func_nm must be non-null, because these filters run before the try block.
        /// </summary>
        public static void WriteLoggerFile(string module_nm = "", string func_nm = "", byte control_num = 0, int table_number = 0, string log_str = "", int attempt = 0, bool write_anyway = false, bool ShowMiliSec = false, string debugModule = "", bool WriteToDebugModuleOnly = false, bool EmphasisMsg = false)
        {
            // The text match uses lower-cased text with a space on both sides, so 'table 21' or
            // 'Table 2,' is not filtered.
            if (table_number == 2 || log_str.ToLower().Contains(" table 2 "))
                return;
            if (table_number == 121 || log_str.ToLower().Contains(" table 121 "))
                return;
            if (!show_serial_comm_event_handler_in_logger && func_nm.Contains("SerialComm_PinChanged"))
                return;

            string v_str_msg = "[INFO MSG:] ";
            string miliSec = "";
            if (ShowMiliSec)
                miliSec = ":" + System.DateTime.Now.Millisecond;

            try
            {
                // A text with twenty asterisks in a row counts as a preformatted banner and
                // replaces the whole message, dropping the [INFO MSG:] prefix, the date and the
                // module fields.
                if (!log_str.Contains("********************"))
                {
                    v_str_msg = v_str_msg + "[Date: " + System.DateTime.Now + miliSec + "]";
                    if (!string.IsNullOrEmpty(module_nm))
                        v_str_msg = v_str_msg + ",[Module: " + module_nm + "]";
                    if (!string.IsNullOrEmpty(func_nm))
                        v_str_msg = v_str_msg + ",[Function: " + func_nm + "]";
                    if (control_num > 0)
                        v_str_msg = v_str_msg + ",[House: " + control_num + "]";
                    if (table_number > 0)
                        v_str_msg = v_str_msg + ",[Table: " + table_number + "]";
                    // Unlike WriteErrorToFile, log_str is joined with ', ' and not bracketed, and
                    // the optional parts carry no trailing commas.
                    v_str_msg = v_str_msg + ", " + log_str;
                    if (attempt > 0)
                        v_str_msg = v_str_msg + ",[Attempt: " + attempt + "]";
                }
                else
                {
                    v_str_msg = log_str;
                }

                // Emphasis places the message between two star lines, each on its own row and
                // indented by a tab: newline, tab, stars, newline, tab, message, newline, tab,
                // stars, newline.
                if (EmphasisMsg)
                {
                    string Stars = "**************************************************************************************";
                    v_str_msg = string.Format("{0}{1}{2}{0}{1}{3}{0}{1}{2}{0}", Environment.NewLine, "\t", Stars, v_str_msg);
                }
                // With no logger this raises a null reference that the catch below swallows.
                LogObj.WriteLoggerFile(v_str_msg, write_anyway, debugModule, WriteToDebugModuleOnly);
            }
            catch (Exception ex)
            {
            }
        }
        #endregion


        #region MELLEMEX RELATED FUNCTIONS
        /// <summary>
        /// Copies EfficeincyDB.xml from the VelvonoNet_History folder into its Archive_Mellemex
        /// subfolder under a numbered name. The number is the count of .xml files already in the
        /// archive plus one, so with two archived files the copy is EfficeincyDB_3.xml. The archive
        /// folder is created first when missing, and nothing is copied when the source file is
        /// absent.
        /// </summary>
        public static void SaveDataForMellemex()
        {
            string strCopyPathArchive = My.MyApplication.Application.Info.DirectoryPath + "\\" + "VelvonoNet_History" + "\\" + "Archive_Mellemex";
            if (!FileSystem.DirectoryExists(strCopyPathArchive))
            {
                FileSystem.CreateDirectory(strCopyPathArchive);
            }
            DirectoryInfo myFolderInfo = new DirectoryInfo(strCopyPathArchive);
            FileInfo[] myFileArray = myFolderInfo.GetFiles("*.xml");
            if (System.IO.File.Exists(My.MyApplication.Application.Info.DirectoryPath + "\\" + "VelvonoNet_History" + "\\" + "EfficeincyDB.xml"))
            {
                FileSystem.CopyFile(My.MyApplication.Application.Info.DirectoryPath + "\\" + "VelvonoNet_History" + "\\" + "EfficeincyDB.xml", strCopyPathArchive + "\\" + "EfficeincyDB_" + (myFileArray.Length + 1) + ".xml");
            }  
        }
        #endregion

        #region "tables related functionality"
        /// <summary>
        /// Renders a DataTable as fixed-width text. It writes a header row of centered column
        /// names, a line of '=' as long as that header line plus its newline, one row per record,
        /// and a closing '=' line followed by a blank line. Every column gets the same width, the
        /// longest column name plus six: with an eight-character longest name the width is 14, so a
        /// value 'abc' gets six spaces before it and five after.
        /// </summary>
        public static void ConvertFastHistoryDBTableToString(DataTable tbl, ref string tbl_str, char col_seperator = '|')
        {
            string cell_str = "";
            string line_str = "";
            string start_spaces = "";
            string end_spaces = "";
            string separator_line = "";
            int spaces_length = 0;

            tbl_str = "";
            short column_width = (short)CalcLongestColumnNameSize(tbl.Columns);
            column_width += 6;

            for (int col = 0; col < tbl.Columns.Count; col++)
            {
                spaces_length = column_width - tbl.Columns[col].ColumnName.Length;
                GetStartAndEndColumnSpace(spaces_length, ref start_spaces, ref end_spaces);
                cell_str = start_spaces + tbl.Columns[col].ColumnName + end_spaces;
                if (!string.IsNullOrEmpty(line_str))
                {
                    line_str += col_seperator.ToString();
                }
                line_str += cell_str;
            }
            tbl_str = tbl_str + line_str + Environment.NewLine;

            line_str = "";
            // The separator is built from tbl_str, which at this point holds only the header line
            // and its newline, so its length follows the header.
            for (short i = 0; i < tbl_str.Length; i++)
            {
                line_str += "=";
                separator_line += "=";
            }
            tbl_str = tbl_str + line_str + Environment.NewLine;

            for (int row = 0; row < tbl.Rows.Count; row++)
            {
                line_str = "";
                for (int col = 0; col < tbl.Columns.Count; col++)
                {
                    if (tbl.Rows[row][col] != DBNull.Value && !string.IsNullOrEmpty(tbl.Rows[row][col].ToString()))
                    {
                        string cell_value = tbl.Rows[row][col].ToString();
                        spaces_length = column_width - cell_value.Length;
                        start_spaces = "";
                        end_spaces = "";
                        // Values that leave fewer than six spaces are cut to the width minus six
                        // and padded with three spaces on each side, so with width 14 a
                        // ten-character value keeps its first eight characters. Values that leave
                        // six or more spaces are centered instead.
                        if (spaces_length < 6)
                        {
                            cell_str = "   " + cell_value.Substring(0, column_width - 6) + "   ";
                        }
                        else
                        {
                            GetStartAndEndColumnSpace(spaces_length, ref start_spaces, ref end_spaces);
                            cell_str = start_spaces + cell_value + end_spaces;
                        }
                    }
                    else
                    {
                        // Null and empty cells become a run of blanks of the full column width,
                        // which keeps later columns aligned.
                        cell_str = new string(' ', column_width);
                    }

                    if (!string.IsNullOrEmpty(line_str))
                    {
                        line_str += col_seperator.ToString();
                    }
                    line_str += cell_str;
                }
                tbl_str = tbl_str + line_str + Environment.NewLine;
            }
            tbl_str = tbl_str + separator_line + Environment.NewLine + Environment.NewLine;
        }

        /// <summary>
        /// Splits TotalSpaceLength into two halves and gives the odd space to the front: 7 gives
        /// four leading and three trailing spaces, 6 gives three and three, and 0 gives none.
        /// </summary>
        public static void GetStartAndEndColumnSpace(int TotalSpaceLength, ref string start_spaces, ref string end_spaces)
        {
            start_spaces = "";
            end_spaces = "";
            for (int i = 1; i <= TotalSpaceLength / 2; i++)
            {
                start_spaces = start_spaces + " ";
                end_spaces = end_spaces + " ";
            }
            if (TotalSpaceLength % 2 != 0)
            {
                start_spaces = start_spaces + " ";
            }
        }

        /// <summary>
        /// Returns the length of the longest column name, or 0 for a table without columns.
        /// </summary>
        private static int CalcLongestColumnNameSize(DataColumnCollection Cols)
        {
            short longest = 0;
            for (int i = 0; i < Cols.Count; i++)
            {
                if (Cols[i].ColumnName.Length > longest)
                {
                    longest = (short)Cols[i].ColumnName.Length;
                }
            }
            return longest;
        }
        #endregion
        #region comvertor functions

        /// <summary>
        /// Reads a tab-separated language file into a LanguageCollection keyed by the first field
        /// of each line. For every Lang value except END_OF_LANGUAGE, the field whose index equals
        /// that value is added to the entry's KeyLanguagesStr when the line has that many fields,
        /// so short lines give shorter lists. A missing file returns an empty collection.
        /// </summary>
        public static LanguageCollection Load_International_Msg(Lang index_lng, string file_path)
        {
            LanguageCollection dt = new LanguageCollection(index_lng);

            string[] lang_data = null;
            bool file_exist = false;
            ControllerLanguage undefined_lang;
            undefined_lang = default(ControllerLanguage);
            List<string> AllLines = null;

            file_exist = FileSystem.FileExists(file_path);

            if (file_exist)
            {
                AllLines = System.IO.File.ReadAllLines(file_path).ToList();
                foreach (string line in AllLines)
                {
                    try
                    {
                        lang_data = line.Split('\t');                        

                        undefined_lang = new ControllerLanguage(index_lng);
                        undefined_lang.key = lang_data[0];

                        foreach (Lang iter in m_arrLanguages)
                        {
                            switch (iter)
                            {
                                case Lang.END_OF_LANGUAGE:
                                    continue;
                            }
                            if (lang_data.Length > (byte)iter)
                            {
                                undefined_lang.KeyLanguagesStr.Add(lang_data[(int)iter]);
                            }
                        }
                        // Any exception from Add is logged as a duplicate key, and reading
                        // continues with the next line.
                        try
                        {
                            object language_item = undefined_lang;
                            dt.Add(ref language_item, ref lang_data[0]);
                        }
                        catch (Exception ex)
                        {
                            WriteErrorToFile("Utilities", "Load_International_Msg", "Duplicate key value(" + lang_data[0] + ") found in language File");
                        }

                    }
                    catch (Exception ex)
                    {
                        WriteErrorToFile("Utilities", "Load_International_Msg", ex.ToString());
                    }
                }
            }
            else
            {
            }
            return dt;
        }

        /// <summary>
        /// Reads main-screen parameter rows from a comma- or tab-separated file. It first chooses
        /// the encoding from a byte-order mark, then switches to tab when the first line does not
        /// split on commas. The first line is a header; each row between a MainScreenStart row and
        /// a MainScreenEnd row supplies a numeric key in field 0 and a name in field 1, and goes
        /// into both output lists in file order, with IndexInGrid counting 0, 1, 2 and so on.
        /// </summary>
        public static void LoadControllerMainScreenParameterFromCSVFile(string file_path, ref List<object> ListOfParametersDefinition, MainScreenParameterExtendDefinition ParameterDefinition, ref List<string> ListOfParametersNames)
        {
            string[] dt = null;
            bool file_exist = false;
            string SectionDelimiter = ",";
            Encoding enc = null;
            bool FoundMainScreenStart = false;

            int index = 0;

            enc = Encoding.Default;

            using (FileStream FS = new FileStream(file_path, FileMode.Open, FileAccess.Read, FileShare.Read)) // not locked
            {
                // One of the listed byte-order marks selects Encoding.Unicode; without one
                // Encoding.Default is kept. Only the first four bytes are read, and
                // TextFieldParser reopens the file below with the chosen encoding.
                if (FS.CanSeek)
                {
                    //we need to peek at the first characters so we can determine the encoding used in this file
                    byte[] fileheader = new byte[5];
                    FS.Read(fileheader, 0, 4);
                    //Big endian is FE FF
                    //Little endian is FF FE
                    if ((fileheader[0] == 0XFF && fileheader[1] == 0XFE) || (fileheader[0] == 0XFE && fileheader[1] == 0XFF) || (fileheader[0] == 0XEF && fileheader[1] == 0XBB && fileheader[2] == 0XBF) || (fileheader[0] == 0X0 && fileheader[1] == 0X0 && fileheader[2] == 0XFE && fileheader[3] == 0XFF))
                    {
                        enc = Encoding.Unicode;
                    }
                    else
                    {
                        enc = Encoding.Default;
                    }
                }
                FS.Close();
            }

            // This first parse only decides the delimiter: a single field on the first line means
            // there were no commas, so tab is used.
            using (TextFieldParser File = new TextFieldParser(file_path, enc))
            {
                File.SetDelimiters(new string[] { SectionDelimiter });
                dt = File.ReadFields();
                //If It is Not csv try Tab
                if (dt.Length == 1)
                {
                    SectionDelimiter = "\t";
                }
            }

            file_exist = FileSystem.FileExists(file_path);

            if (file_exist)
            {
                using (TextFieldParser File = new TextFieldParser(file_path, enc))
                {
                    File.SetDelimiters(new string[] { SectionDelimiter });
                    dt = File.ReadFields();

                    // If the header still gives one field with the chosen delimiter, the file is
                    // taken as having no parameters and nothing is added.
                    if (dt.Length == 1)
                    {
                        return;
                    }

                    while (!File.EndOfData)
                    {
                        try
                        {
                            // Rows that fail, such as one with a non-numeric key or only one
                            // field, are skipped by the empty catch.
                            dt = File.ReadFields();

                            if (dt[0] == "MainScreenEnd")
                            {
                                return;
                            }

                            // The MainScreenStart row itself is not added, because the flag is set
                            // only after this check; rows before it are ignored.
                            if (FoundMainScreenStart)
                            {
                                ParameterDefinition.Key = (MainScreenParametersKeys)Convert.ToInt32(dt[0]);
                                ParameterDefinition.Name = dt[1];
                                ParameterDefinition.DisplayStatus = true;
                                ParameterDefinition.IndexInGrid = index; //the order by which those parameters are updated, not the order in which they are displayed.
                                index++;
                                ListOfParametersDefinition.Add(ParameterDefinition);
                                ListOfParametersNames.Add(ParameterDefinition.Name);
                            }
                            if (dt[0] == "MainScreenStart")
                            {
                                FoundMainScreenStart = true;
                            }
                        }
                        catch
                        {

                        }
                    }
                }
            }
            else
            {
            }
        }

        /// <summary>
        /// Returns Encoding.Unicode when one of the same byte-order marks starts the stream and
        /// null otherwise, so a caller must supply its own fallback. Reading moves the stream
        /// forward by up to four bytes.
        /// </summary>
        private static Encoding SetFileEncoding(FileStream @file)
        {
            Encoding enc = null;
            //we need to peek at the first characters so we can determine the encoding used in this file
            byte[] fileheader = new byte[5];
            @file.Read(fileheader, 0, 4);
            //Big endian is FE FF
            //Little endian is FF FE
            if ((fileheader[0] == 0XFF && fileheader[1] == 0XFE) || (fileheader[0] == 0XFE && fileheader[1] == 0XFF) || (fileheader[0] == 0XEF && fileheader[1] == 0XBB && fileheader[2] == 0XBF) || (fileheader[0] == 0X0 && fileheader[1] == 0X0 && fileheader[2] == 0XFE && fileheader[3] == 0XFF))
            {
                enc = Encoding.Unicode;
            }
            return enc;
        }

        /// <summary>
        /// Returns the index of the first line equal to SearchedString (whole-string mode) or
        /// containing it, or -1 when none matches. In substring mode a null line throws; the
        /// exception is logged and the result is also -1.
        /// </summary>
        public static int SearchStringInLines(string SearchedString, List<string> Lines, bool SearchTheWholeString = false)
        {
            string FoundResult = null;        
            int IndexInLines = -1;
            try
            {
                if (SearchTheWholeString)
                {
                    FoundResult = (from x in Lines where x == SearchedString select x).FirstOrDefault();
                }
                else
                {
                    FoundResult = (from x in Lines where x.Contains(SearchedString) select x).FirstOrDefault();
                }
                IndexInLines = Lines.IndexOf(FoundResult);
        
            }          
            catch (Exception ex)
            {
                WriteErrorToFile("Utilities", "SearchStringInLines", ex.ToString());
            }
            return IndexInLines;
        }

        /// <summary>
        /// Fills Result with one list per tab-separated line. Each list holds the fields from index
        /// 2 (or 0 with IncludeKeyAndEnglish) up to and including the index equal to the number of
        /// Lang values. Each line therefore needs at least that count plus one fields, or the
        /// indexer throws to the caller; with five Lang values a line yields fields 2 to 5.
        /// </summary>
        public static void GetLangaugeStringForDevices(List<string> LangauesLine, ref  List<List<string>> Result, bool IncludeKeyAndEnglish = false)
        {
           
            string[] temp = null;
            List<string> temp_list = null;
            short index = 2;
            if (IncludeKeyAndEnglish)
            {
                index = 0;
            }

            Result.Clear();

            foreach (string line in LangauesLine)
            {
                temp_list = new List<string>();
                temp = line.Split('\t');
                for (int i = index, loopTo = Enum.GetValues(typeof(Lang)).Length; i <= loopTo; i++)
                {
                    temp_list.Add(temp[i]);
                }

                Result.Add(temp_list);
            }
        }

        private static void InitializeAlarmLanguageCollection()
        {
            LoadAlarmsFile(Lang.ENGLISH);
        }
        /// <summary>
        /// Creates an empty MyCol for the language, then replaces it with the collection read from
        /// Alarm.csv in the language folder. On an exception the field is cleared through
        /// DisposeObject, so the next GetAlarmMessage call loads again.
        /// </summary>
        private static void LoadAlarmsFile(Lang SelectedLang)
        {
            try
            {
                m_objAlarmLanguage = new MyCol(SelectedLang);
                m_objAlarmLanguage = Load_International_Msg(SelectedLang, modConsts.LanguageFolder + "Alarm.csv");
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Utilities", "LoadAlarmsFile", ex.ToString());
                DisposeObject(ref m_objAlarmLanguage);
            }
        }
        /// <summary>
        /// Looks up the alarm text by the low byte of AlarmCode under the key Alarm_List_&lt;n&gt;.
        /// When the text contains '#', the first '#' is replaced by the high part of the code,
        /// AlarmCode / 256 truncated. For 0x0305 with the text 'Fan # failed', the key is
        /// Alarm_List_5 and the result is 'Fan 3 failed'. A high part of 0 removes the '#' without
        /// inserting a number, and code 0 gives '.....'. The collection is loaded with Lang.ENGLISH
        /// on first use, and AlarmLanguage picks the column.
        /// </summary>
        public static object GetAlarmMessage(int AlarmCode, Lang AlarmLanguage)
        {
            string Message = null;
            string AlarmRetVal = null;
            int ModuleAlarmCode = 0;

            if (m_objAlarmLanguage == null)
                InitializeAlarmLanguageCollection();
            
            if (AlarmCode == 0)
            {
                AlarmRetVal = ".....";
            }
            else
            {
                AlarmRetVal = (m_objAlarmLanguage["Alarm_List_" + Convert.ToString((AlarmCode & 0XFF).ToString()).Trim(' '), AlarmLanguage]).ToString();
            }            

            ModuleAlarmCode = AlarmRetVal.IndexOf("#") + 1;
            if (ModuleAlarmCode > 0)
            {
                Message = AlarmRetVal.Substring(0, ModuleAlarmCode - 1);
                if ((int)(AlarmCode / 256.0) != 0)
                {
                    Message += (int)(AlarmCode / 256.0);
                }
                Message += AlarmRetVal.Substring(ModuleAlarmCode);
                AlarmRetVal = Message;
            }
            return AlarmRetVal;
        }
        #endregion

        #region Memory Data Handling

        /// <summary>
        /// Reads one value from Buff at Index, taking the width from the runtime type of Data: 2
        /// bytes for short or ushort, 4 for int, uint or float, 1 for byte. It stores the decoded
        /// value in Data and advances Index by that width. When Index is already past the end of
        /// Buff, Data becomes the int 0 and Index is left alone. Types outside that list leave Data
        /// and Index unchanged, and exceptions are swallowed, so after a failed read the caller
        /// sees its old values.
        /// </summary>
        public static void ElementConverter(ref byte[] Buff, ref object Data, DataDirection ConvertDirection, ref int Index, bool IsBigEndian)
        {
            byte[] ConvertedBuff = null;
            int i = 0;
            int j = 0;
            int buffsize = 0;

            try
            {
                if (Index >= Buff.Length)
                {
                    Data = 0;
                    return;
                }

                // For big-endian data the bytes are copied in reverse into ConvertedBuff before
                // BitConverter reads them, because BitConverter uses the host's byte order, which
                // is little-endian on typical PCs. For example, the bytes 01 02 read as a short
                // give 258 (0x0102).
                if (IsBigEndian)
                {
                    if (Data is short || Data is ushort)
                    {
                        buffsize = 2;
                    }
                    else if (Data is int || Data is uint)
                    {
                        buffsize = 4;
                    }
                    else if (Data is float)
                    {
                        buffsize = 4;
                    }
                    else if (Data is byte)
                    {
                        buffsize = 1;
                    }
                    ConvertedBuff = new byte[buffsize];

                    if (ConvertDirection == DataDirection.DATA_TO_PC)
                    {
                        j = 0;
                        for (i = Index + buffsize - 1; i >= Index; i += -1)
                        {
                            ConvertedBuff[j] = Buff[i];
                            j++;
                        }

                        if (Data is short)
                        {
                            Data = BitConverter.ToInt16(ConvertedBuff, 0);
                            Index = Index + 2;
                        }
                        else if (Data is ushort)
                        {
                            Data = BitConverter.ToUInt16(ConvertedBuff, 0);
                            Index = Index + 2;

                        }
                        else if (Data is int)
                        {
                            Data = BitConverter.ToInt32(ConvertedBuff, 0);
                            Index = Index + 4;
                        }
                        else if (Data is uint)
                        {
                            Data = BitConverter.ToUInt32(ConvertedBuff, 0);
                            Index = Index + 4;
                        }
                        else if (Data is float)
                        {
                            Data = BitConverter.ToSingle(ConvertedBuff, 0);
                            Index = Index + 4;
                        }
                        else if (Data is byte)
                        {
                            Data = Buff[Index];
                            Index = Index + 1;
                        }
                    }
                    else
                    {
                        throw new Exception();
                    }
                }
                else
                {
                    // Little-endian data is read in place, which relies on the host order matching
                    // the buffer.
                    if (ConvertDirection == DataDirection.DATA_TO_PC)
                    {
                        if (Data is short)
                        {
                            Data = BitConverter.ToInt16(Buff, Index);
                            Index = Index + 2;
                        }
                        else if (Data is ushort)
                        {
                            Data = BitConverter.ToUInt16(Buff, Index);
                            Index = Index + 2;
                        }
                        else if (Data is int)
                        {
                            Data = BitConverter.ToInt32(Buff, Index);
                            Index = Index + 4;
                        }
                        else if (Data is uint)
                        {
                            Data = BitConverter.ToUInt32(Buff, Index);
                            Index = Index + 4;
                        }
                        else if (Data is float)
                        {
                            Data = BitConverter.ToSingle(Buff, Index);
                            Index = Index + 4;
                        }
                        else if (Data is byte)
                        {
                            Data = Buff[Index];
                            Index = Index + 1;
                        }
                    }
                    else
                    {
                        if (Data is short || Data is ushort)
                        {
                            buffsize = 2;
                        }
                        else if (Data is int || Data is uint)
                        {
                            buffsize = 4;
                        }
                        else if (Data is float)
                        {
                            buffsize = 4;
                        }
                        else if (Data is byte)
                        {
                            buffsize = 1;
                        }
                        ConvertedBuff = new byte[buffsize];
                        throw new Exception();
                    }
                }
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Decodes little-endian data like the overload above, but Index is passed by value and
        /// never advanced, and there is no end-of-buffer check. A read past the end throws inside
        /// the try, and Data_Type keeps its old value.
        /// </summary>
        public static void ElementConverter(ref byte[] Buff, ref object Data_Type, DataDirection ConvertDirection, int Index)
        {
            byte[] ConvertedBuff = null;
            int i = 0;
            int buffsize = 0;

            try
            {
                if (ConvertDirection == DataDirection.DATA_TO_PC)
                {
                    if (Data_Type is short)
                    {
                        Data_Type = BitConverter.ToInt16(Buff, Index);
                    }
                    else if (Data_Type is ushort)
                    {
                        Data_Type = BitConverter.ToUInt16(Buff, Index);
                    }
                    else if (Data_Type is int)
                    {
                        Data_Type = BitConverter.ToInt32(Buff, Index);
                    }
                    else if (Data_Type is uint)
                    {
                        Data_Type = BitConverter.ToUInt32(Buff, Index);

                    }
                    else if (Data_Type is float)
                    {
                        Data_Type = BitConverter.ToSingle(Buff, Index);

                    }
                    else if (Data_Type is byte)
                    {
                        Data_Type = Buff[Index];
                    }
                }
                else
                {
                    if (Data_Type is short || Data_Type is ushort)
                    {
                        buffsize = 2;
                    }
                    else if (Data_Type is int || Data_Type is uint)
                    {
                        buffsize = 4;
                    }
                    else if (Data_Type is float)
                    {
                        buffsize = 4;
                    }
                    else if (Data_Type is byte)
                    {
                        buffsize = 1;
                    }

                    throw new Exception();
                }
            }

            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Little-endian decode that advances Index like ElementConverter and also treats a Boolean
        /// as one byte. The byte read replaces the bool, so Data_Type comes back as a byte. There
        /// is no try block here, so a read past the end of Buff reaches the caller.
        /// </summary>
        public static void ElementConverterA(ref byte[] Buff, ref object Data_Type, DataDirection ConvertDirection, ref int Index)
        {
            byte[] ConvertedBuff = null;
            int i = 0;
            int j = 0;
            int buffsize = 0;

            

            if (Data_Type.GetType().IsEnum)
            {
                ElementConverterE(ref Buff, ref Data_Type, ConvertDirection, ref Index);
            }
            else
            {
                if (ConvertDirection == DataDirection.DATA_TO_PC)
                {
                    if (Data_Type is short)
                    {
                        Data_Type = BitConverter.ToInt16(Buff, Index);
                        Index = Index + 2;
                    }
                    else if (Data_Type is ushort)
                    {
                        Data_Type = BitConverter.ToUInt16(Buff, Index);
                        Index = Index + 2;
                    }

                    else if (Data_Type is int)
                    {
                        Data_Type = BitConverter.ToInt32(Buff, Index);
                        Index = Index + 4;
                    }
                    else if (Data_Type is uint)
                    {
                        Data_Type = BitConverter.ToUInt32(Buff, Index);
                        Index = Index + 4;
                    }
                    else if (Data_Type is float)
                    {
                        Data_Type = BitConverter.ToSingle(Buff, Index);
                        Index = Index + 4;
                    }
                    else if (Data_Type is byte)
                    {
                        Data_Type = Buff[Index];
                        Index = Index + 1;
                    }
                    else if (Data_Type.GetType().Name == "Boolean")
                    {
                        Data_Type = Buff[Index];
                        Index = Index + 1;
                    }
                }
                else
                {
                    if (Data_Type is short || Data_Type is ushort)
                    {
                        buffsize = 2;
                    }
                    else if (Data_Type is int || Data_Type is uint)
                    {
                        buffsize = 4;
                    }
                    else if (Data_Type is float)
                    {
                        buffsize = 4;
                    }
                    else if (Data_Type is byte || Data_Type.GetType().Name == "Boolean")
                    {
                        buffsize = 1;
                    }
                    throw new Exception();
                }
            }
        }

        /// <summary>
        /// Advances Index by the width of Data_Type's runtime type without reading anything, which
        /// lets a caller skip a field: 2 for short or ushort, 4 for int, uint or float, 1 for byte,
        /// and 0 for any other type.
        /// </summary>
        public static void ElementConverterB(object Data_Type, ref int Index)
        {
            if (Data_Type is short)
            {
                Index = Index + 2;
            }
            else if (Data_Type is ushort)
            {
                Index = Index + 2;
            }
            else if (Data_Type is int)
            {
                Index = Index + 4;
            }
            else if (Data_Type is uint)
            {
                Index = Index + 4;

            }
            else if (Data_Type is float)
            {
                Index = Index + 4;

            }
            else if (Data_Type is byte)
            {
                Index = Index + 1;
            }
        }

        public static void ElementConverterE(ref byte[] Buff, ref object Data_Type, DataDirection ConvertDirection, ref int Index)
        {
            throw new Exception();
        }
        #endregion
        #region Memory Setting and Collecting
        /// <summary>
        /// Loads ControllersCommands.DB as XML and returns the version element that best fits the
        /// controller, storing the same element in ControllerCommandsSet. Without a memory version,
        /// a target number is built from major, minor and (outside the AC family) revision as
        /// two-digit parts, and the highest available number not above it is chosen. With a memory
        /// version N, Version_N, Version_N-1 and so on down to Version_0 are tried until one
        /// exists. When nothing matches, ControllerCommandsSet keeps the value passed in.
        /// </summary>
        public static object GetControllerCommandsData(ref XElement ControllerCommandsSet, ControllerType ControlType, short major, short minor, short revision, int memoryVersion)
        {

            XElement ControllerCommands = null;
            List<int> ControllerCommandsVersionsAvailable = null;
            List<string> ControllerCommandsVersionsNames = null;
            string FoundControllerCommandsDataName = "";
            bool TheControllerIsPlatinumOrAC2000Family = false;
            String strVersion = null;
            IEnumerable<XElement> SelectedCommandVersion = null;
        
            // Only members of ALL_AC set this flag, and its one effect is to drop the revision
            // from the target version number below.
            if (ALL_AC.Contains(ControlType))
            {
                TheControllerIsPlatinumOrAC2000Family = true;
            }

            Utilities.WriteLoggerFile("Utilities", "GetControllerCommandsData", 0, 0, string.Format("ControlType={0}, major={1}, minor={2}, revision={3} ", ControlType.ToString(), major, minor, revision), 0, true);
            try
            {
               
                ControllerCommands = XElement.Load((modConsts.DBFolder + "ControllersCommands.DB"));
                // Type values above 1100 and below 1121 read their commands from the PLATINUM_PRO
                // section when a memory version is given.
                if ((int) ControlType > 1100 && ((int) ControlType < 1121 && memoryVersion > 0))
                {
                    ControlType = ControllerType.PLATINUM_PRO;
                }
                // 'Version_' and the dots are removed from each version element's name before
                // parsing, so Version_2.10 becomes 210. A name that does not parse throws, and the
                // exception is logged.
                ControllerCommandsVersionsAvailable = (from el in ControllerCommands.Elements(ControlType.ToString()).Elements() select int.Parse(el.Name.ToString().Replace("Version_", "").Replace(".", ""))).ToList();
                ControllerCommandsVersionsNames = (from el in ControllerCommands.Elements(ControlType.ToString()).Elements() select el.Name.ToString()).ToList();

                int FoundNameIndex = 0;
                ControllerCommandsVersionsAvailable.Sort();
                if (memoryVersion < 1)
                {
                    // For an AC-family controller with major 2 and minor 10 this gives '0210',
                    // that is 210, because the empty string formats as nothing; any other
                    // controller with revision 5 gives '021005'. Among available versions 200, 210
                    // and 300, the target 210 selects 210, as the scan runs from the highest
                    // number down.
                    strVersion = string.Format("{0:00}", major) + string.Format("{0:00}", minor) + string.Format("{0:00}", (TheControllerIsPlatinumOrAC2000Family ? (object)"" : revision));
                    FoundNameIndex = int.Parse(strVersion);
                    for (var i = ControllerCommandsVersionsAvailable.Count - 1; i >= 0; i += -1)
                    {
                        if (!(ControllerCommandsVersionsAvailable[i] > FoundNameIndex))
                        {
                            FoundControllerCommandsDataName = ControllerCommandsVersionsNames[i];
                            FoundNameIndex = ControllerCommandsVersionsAvailable[i];
                            i = -1; //break
                        }
                    }
                    SelectedCommandVersion = from el in ControllerCommands.Elements(ControlType.ToString()).Elements() where el.Name == FoundControllerCommandsDataName select el;
                }
                else
                {
                    FoundNameIndex = memoryVersion;
                    for (var i = FoundNameIndex; i >= 0; i += -1)
                    {

                        FoundControllerCommandsDataName = "Version_" + i;
                        SelectedCommandVersion = from el in ControllerCommands.Elements(ControlType.ToString()).Elements() where el.Name == FoundControllerCommandsDataName select el;
                        
                        if (SelectedCommandVersion.Any())
                        {
                            i = -1; //exit_loop
                        }
                    }
                }

                if (SelectedCommandVersion.Count() > 0)
                {
                    ControllerCommandsSet = SelectedCommandVersion.ElementAtOrDefault(0);
                }

                DisposeObject(ref SelectedCommandVersion);
            }
                catch (Exception ex)
            {
                WriteErrorToFile("Utilities", "GetControllerCommandsData", ex.ToString());
            }


            // Clearing the lists and removing every node from the loaded root detaches the
            // selected version element. That element keeps its own children, so the returned value
            // is still usable.
            ControllerCommandsVersionsAvailable?.Clear();
            ControllerCommandsVersionsNames?.Clear();
            ControllerCommands?.RemoveAll();
            DisposeObject(ref ControllerCommandsVersionsAvailable);
            DisposeObject(ref ControllerCommandsVersionsNames);
            DisposeObject(ref ControllerCommands);

            return ControllerCommandsSet;
        }

        /// <summary>
        /// Last protocol error text, consumed and cleared by WriteErrorToSystemMessageFile. The
        /// setter holds syncLockObj; reads are not locked.
        /// </summary>
        public static string ProtocolError
        {
            get
            {
                return m_strProtocolError;
            }
            set
            {
                lock (syncLockObj)
                {
                    m_strProtocolError = value;                    
                }
            }
        }

        private static string m_strProtocolError;
        
        public static void GetCommandData(byte Command, ref byte commandVersion, ref short commandSize, XElement ControllerCommandsData)
        {
            IEnumerable<XElement> CommandQuery = null;
            try
            {
                CommandQuery = from el in ControllerCommandsData.Elements() where el.Name == "Command_" + Command select el;

                if (CommandQuery.Count() > 0)
                {
                    throw new Exception();
                }
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Utilities", "GetCommandData", ex.ToString());
            }
            DisposeObject(ref CommandQuery);
        }

        /// <summary>
        /// Empties and releases an object, then sets the caller's variable to default. Arrays have
        /// every element reset, collections are cleared through IList (a collection that is not an
        /// IList throws, and the exception is ignored), and a DataTable loses its rows. Anything
        /// IDisposable is then disposed. The contents are cleared in place, so every other
        /// reference to the same array, list or table sees it emptied too; call it only on objects
        /// no one else still uses.
        /// </summary>
        public static void DisposeObject<T>(ref T obj)
        {
            if (obj != null)
            {
                Type ObjType = obj.GetType();
                try
                {
                    if (ObjType.IsArray)
                    {
                        Array TempObj = obj as Array;
                        Array.Clear(TempObj, 0, TempObj.Length);
                    }
                    else if (obj is IEnumerable)
                    {
                        ((IList)obj).Clear();
                    }
                    else
                    {
                        var DtTable = obj as DataTable;
                        if (DtTable != null)
                        {
                            DtTable.Clear();
                        }
                    }
                }
                catch (Exception ex)
                {
                }
            }

            var Disposable = obj as IDisposable;
            if (Disposable != null)
            {
                Disposable.Dispose();
            }

            obj = default(T);
        }
        /// <summary>
        /// True whenever any debugger is attached to the process.
        /// </summary>
        public static bool IsAppRunsFrom_VS_IDE()
        {
            if (Debugger.IsAttached)
            {                
                return true;                
            }
            else return false;            
        }
        /// <summary>
        /// Platinum family means membership in ALL_PLATINUMS or a numeric type value from 1101 to
        /// 1120.
        /// </summary>
        public static bool IsPLatinumFamily(ControllerType TypeOfController)
        {
            if (ALL_PLATINUMS.Contains(TypeOfController) || ((int)TypeOfController > 1100) && ((int)TypeOfController < 1121))
            {
                return true;
            }
            else return false;
        }
        public static bool IsACFamily(ControllerType TypeOfController)
        {
            if (ALL_AC.Contains(TypeOfController))
            {
                return true;
            }
            else return false;
        }
       
        /// <summary>
        /// Only checks that the text contains an '@' and a '.' anywhere, so 'a.b@c' passes; a null
        /// email throws.
        /// </summary>
        public static bool ValidateEmail(string email)
        {
            if (!email.Contains("@"))
                return false;
            if (email.IndexOf(".") < 0)
                return false;
            return true;
        }

        /// <summary>
        /// Maps controller types to a manual PDF name in the manuals folder and reports whether
        /// that file exists. Numeric type values from 1100 to 1121 inclusive share the
        /// PLATINUM_PLUS manual, and types without a case return false.
        /// </summary>
        public static bool check_if_controller_manual_file_exist(ControllerType controller)
        {
            string manual_path = modConsts.ManualsFolder;
            switch (controller)
            {
                case ControllerType.PLATINUM_PLUS:
                case ControllerType.PLATINUM_PRO:
                case var @case when (int)@case >= 1100 && (int)@case <= 1121:
                    return File.Exists(manual_path + "2.23 Manual.pdf");
                case ControllerType.PLATINUM_2_82:
                    return File.Exists(manual_path + "2.83 Manual.pdf");
                case ControllerType.AC2000_HP_BROILER:
                case ControllerType.AC2000_BROILER:
                case ControllerType.AC2000_PLUS_BROILER:
                case ControllerType.AC2000_PLUS_PIG:
                case ControllerType.AC2000_PIG:
                    return File.Exists(manual_path + "AC 2000 PLUS SE Broiler " + ".pdf");
                case ControllerType.AC2000_BREEDER:
                case ControllerType.AC2000_PLUS_BREEDER:
                    return File.Exists(manual_path + "AC 2000 PLUS SE Broiler " + ".pdf");
                default:
                    return false;
            }
        }

        /// <summary>
        /// Returns false for DBNull or for a value whose text ends in '-', and true otherwise.
        /// Empty text makes the last-character Substring throw, so CheckPercentageValue rules out
        /// empty text before calling this.
        /// </summary>
        public static bool CheckMinus(object Value)
        {
            if (Convert.IsDBNull(Value))
                return false;
            string input_str = Value.ToString();
            string last_char = input_str.Substring(input_str.Length - 1);

            if (last_char == "-")
                return false;
            else
                return true;
        }

        /// <summary>
        /// Parses a number from text. Text that Simulate.IsNumeric accepts is converted directly;
        /// otherwise only the characters it accepts are kept and joined, so 'H12a3' becomes 123.
        /// Text with no such characters, or any conversion failure, gives -1.
        /// </summary>
        public static int GetNumberFromString(string InputString)
        {
            int MyNumber = 0;
            char[] OnlyNumbers = null;
            try
            {
                if (Simulate.IsNumeric(InputString))
                {
                    return Convert.ToInt32(Simulate.Val(InputString));
                }
                OnlyNumbers = (InputString.ToCharArray().Where(w => Simulate.IsNumeric(w))).ToArray();
                InputString = string.Join("", OnlyNumbers);
                if (string.IsNullOrEmpty(InputString))
                {
                    return -1;
                }
                return Convert.ToInt32(Simulate.Val(InputString));
            }
            catch (Exception ex)
            {
                return -1;
            }
        }
        /// <summary>
        /// Accepts a value only if it is not DBNull or empty, does not end in '-', is numeric for
        /// Simulate.IsNumeric, and lies between 0 and 100 inclusive; '100' passes and '100.5' does
        /// not.
        /// </summary>
        public static bool CheckPercentageValue(object Value)
        {
            if (Convert.IsDBNull(Value))
                return false;

            if (string.IsNullOrEmpty(Value.ToString()))
                return false;

            if (CheckMinus(Value) == false || Simulate.IsNumeric(Value) == false)
                return false;

            if (CheckMinMaxValue(Value, 0, 100) == false)
                return false;

            return true;
        }

        /// <summary>
        /// Inclusive range test on float conversions of all three values, so '5' against 0 and 5 is
        /// in range. A value that cannot be converted returns false instead of throwing.
        /// </summary>
        public static bool CheckMinMaxValue(object Value, object minVal, object maxVal)
        {
            try
            {
                if ((Convert.ToSingle(Value) < Convert.ToSingle(minVal) || Convert.ToSingle(Value) > Convert.ToSingle(maxVal)))
                {
                    return false;
                }
                return true;
            }
            catch (Exception excp)
            {
                return false;
            }
        }        
        /// <summary>
        /// Same float comparison as CheckMinMaxValue but without a try block, so conversion errors
        /// reach the caller. The bounds are inclusive, so a value equal to maxVal is InRange.
        /// </summary>
        public static BelowMinOrOverMax CheckValueLimit(object Value, object minVal, object maxVal)
        {
               
            if (Convert.ToSingle(Value) < Convert.ToSingle(minVal))
            {
                return BelowMinOrOverMax.BelowMin;
            } else if (Convert.ToSingle(Value) > Convert.ToSingle(maxVal))
            {
                return BelowMinOrOverMax.OverMax;
            }
            return BelowMinOrOverMax.InRange;
            
        }

        /// <summary>
        /// Compares as floats but returns the original object, so the result keeps its type; on a
        /// tie Val1 is returned.
        /// </summary>
        public static object GetMaxValue(object Val1, object Val2)
        {
            if (Convert.ToSingle(Val1) < Convert.ToSingle(Val2))
            {
                return Val2;
            }
            else if (Convert.ToSingle(Val1) > Convert.ToSingle(Val2))
            {
                return Val1;
            }
            else
                return Val1;
        }
        public static void ShowMinMaxMsg(string str, object minval, object maxval)
        {
            string str_Renamed = str + " " + minval.ToString() + "..." + maxval.ToString();
        }
        /// <summary>
        /// Builds 'text min...max', for example 'Range 0...100', stores it in ReturnMessage and
        /// returns the same string.
        /// </summary>
        public static object ShowMinMaxMsg(string str, object minval, object maxval, ref string ReturnMessage)
        {
            ReturnMessage = str + " " + minval.ToString() + "..." + maxval.ToString();
            return ReturnMessage;
        }

        /// <summary>
        /// Tests whether the file can be opened for read-write with a full lock, by opening and
        /// closing it through the VB file-number API. It reports 'OK', 'IN_USE' or 'NOT_EXIST'
        /// through file_error, and any open failure, not only a sharing conflict, is reported as
        /// 'IN_USE'.
        /// </summary>
        public static bool Check_File(string file, ref string file_error)
        {
            if (FileSystem.FileExists(file))
            {
                try
                {
                    int FileNumber = Microsoft.VisualBasic.FileSystem.FreeFile();
                    Microsoft.VisualBasic.FileSystem.FileOpen(FileNumber, file, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite);
                    Microsoft.VisualBasic.FileSystem.FileClose(FileNumber);
                    file_error = "OK";
                    return true;
                }
                catch
                {
                    file_error = "IN_USE";
                    return false;
                }

            }
            else
            {
                file_error = "NOT_EXIST";
                return false;
            }
        }
        #endregion

        #region Array Functions
        /// <summary>
        /// Strips trailing spaces only, so 'ab  ' becomes 'ab'. An all-space or empty string makes
        /// the scan read before the start; the catch then returns the input unchanged.
        /// </summary>
        public static string RemoveRightSpaces(string from_string)
        {
            int Len = 0;
            string StringToReturn = null;

            try
            {
                Len = from_string.Length;
                while (from_string.Substring(Len - 1, 1) == " ")
                    Len--;

                StringToReturn = from_string.Substring(0, Len);
                return StringToReturn;
            }
            catch (Exception ex)
            {
                return from_string;
            }
        }

        /// <summary>
        /// True when both arrays have the same length and equal bytes at every position; a null
        /// array throws.
        /// </summary>
        public static bool ArraysTheSame(byte[] array1, byte[] array2)
        {
            int i = 0;
            bool retval = true;

            if (array1.Length == array2.Length)
            {
                for (i = 0; i < array1.Length; i++)
                {
                    if (!(array1[i] == array2[i]))
                    {
                        retval = false;
                        break;
                    }
                }
            }
            else
            {
                retval = false;
            }
            return retval;
        }
        /// <summary>
        /// Elements are compared with object.Equals, so boxed numbers of the same type and value
        /// match.
        /// </summary>
        public static bool ArraysTheSame(object[] array1, object[] array2)
        {
            int i = 0;
            bool retval = true;

            if (array1.Length == array2.Length)
            {
                for (i = 0; i < array1.Length; i++)
                {
                    if (!object.Equals(array1[i], array2[i]))
                    {
                        retval = false;
                        break;
                    }
                }
            }
            else
            {
                retval = false;
            }
            return retval;
        }

        /// <summary>
        /// Checks that both arrays have the same length and that each element of array1 appears
        /// somewhere in array2, in any order; two nulls count as alike. Matching goes through
        /// FindItemInArray(object), so string elements compare ignoring case. Counts are not
        /// compared, so ['a','a'] and ['a','b'] are alike.
        /// </summary>
        public static bool ArraysAlike(object[] array1, object[] array2)
        {
            int i = 0;
            bool retval = true;

            if (array1 == null && array2 != null)
            {
                return false;
            }
            else if (array1 != null && array2 == null)
            {
                return false;
            }
            else if (array1 == null && array2 == null)
            {
                return true;
            }

            if (array1.Length == array2.Length)
            {
                for (i = 0; i < array1.Length; i++)
                {
                    // The current element is stored in the shared mSearchedValue for the predicate
                    // to read; it is assigned directly, not through the locked SearchedValue
                    // setter.
                    mSearchedValue = array1[i];
                    if (!Array.Exists(array2, (new Predicate<object>(FindItemInArray))))
                    {
                        retval = false;
                        break;
                    }
                }
            }
            else
            {
                retval = false;
            }
            return retval;
        }
        #endregion

        #region Main screen

        /// <summary>
        /// Maps each AC2000 type to the AC2000 screen and each named Platinum, SMART and RFS6 type
        /// to its own screen; any other type also falls back to AC2000.
        /// </summary>
        public static CONTROLLERS_MAIN_SCREEN_TYPES GetControllerMainScreenType(ControllerType control_type)
        {
            switch (control_type)
            {
                case ControllerType.AC2000_PIG:
                case ControllerType.AC2000_BROILER:
                case ControllerType.AC2000_BREEDER:
                case ControllerType.AC2000_HP_BROILER:
                case ControllerType.AC2000_PLUS_BREEDER:
                case ControllerType.AC2000_PLUS_BROILER:
                case ControllerType.AC2000_PLUS_PIG:
                    
                    return CONTROLLERS_MAIN_SCREEN_TYPES.AC2000;
                case ControllerType.PLATINUM_PLUS:
                    return CONTROLLERS_MAIN_SCREEN_TYPES.PLATINUM_2_23;                    
                case ControllerType.PLATINUM_PRO:
                    return CONTROLLERS_MAIN_SCREEN_TYPES.PLATINUM_PRO;                    
                case ControllerType.PLATINUM_PIGS:
                    return CONTROLLERS_MAIN_SCREEN_TYPES.PLATINUM_PIGS;
                case ControllerType.PLATINUM_2_82:
                    return CONTROLLERS_MAIN_SCREEN_TYPES.PLATINUM_2_82;
                case ControllerType.SMART:
                    return CONTROLLERS_MAIN_SCREEN_TYPES.SMART;
                case ControllerType.RFS6:
                    return CONTROLLERS_MAIN_SCREEN_TYPES.RFS6;
                default:
                    return CONTROLLERS_MAIN_SCREEN_TYPES.AC2000;
            }
        }

        /// <summary>
        /// Appends one row of main-screen values to 'Farm-&lt;farm&gt; Flock-&lt;n&gt;
        /// House-&lt;name&gt; Main_Screen_Data.csv' in a per-farm folder under collect_dir. Six
        /// fixed fields come first (farm, date, time, house name, house number, flock), then the
        /// value in column ControllerColumnIndexInMainGrid of each grid row. A header built from
        /// column 0 of each grid row is written when the file is new, or when its first line has
        /// three or fewer fields, in which case the old file is deleted first. Errors are logged.
        /// </summary>
        public static void CollectMainScreen(string farm_name, string collect_dir, int flock_number, int selected_house_ID, string control_name, DataTable main_screen_grid_dt, byte ControllerColumnIndexInMainGrid)
        {
            string csv_file_name = null;
            int i = 0;
            int j = 0;
            string target_path = null;
            Encoding enc = null;
            bool addHeader = false;
            string SectionDelimiter = ",";
            try
            {
                enc = Encoding.Default;
                NumberFormatInfo i_info = NumberFormatInfo.CurrentInfo;
                // When the culture uses a comma as decimal separator, fields are separated by ';'
                // so that a number such as 1,5 stays in one field.
                if (i_info.NumberDecimalSeparator == ",")
                {
                    SectionDelimiter = ";";
                } else
                {
                    SectionDelimiter = ",";
                }

                string HeaderLine = "Farm Name" + SectionDelimiter + "Collect Date" + SectionDelimiter + "Collect Time" + SectionDelimiter + "House Name" + SectionDelimiter + "House Number" + SectionDelimiter + "Flock Number" + SectionDelimiter;
                
                string ValuesLine = farm_name + SectionDelimiter + DateTime.Now.ToShortDateString() + SectionDelimiter + DateTime.Now.ToLongTimeString() + SectionDelimiter + control_name + SectionDelimiter + selected_house_ID.ToString() + SectionDelimiter + flock_number.ToString() + SectionDelimiter;

                
                csv_file_name = "Farm-" + farm_name + " Flock-" + flock_number + " House-" + control_name + " Main_Screen_Data.csv";

                // collect_dir must be non-empty; a trailing backslash is added when it is missing.
                if (collect_dir.Substring(collect_dir.Length - 1) != "\\")
                    collect_dir += "\\";

                FileSystem.CreateDirectory(collect_dir + farm_name);

                target_path = collect_dir + farm_name + "\\" + csv_file_name;
                
                if (FileSystem.FileExists(target_path))
                {
                    StreamReader SR = File.OpenText(target_path);
                    var FirstLine = SR.ReadLine();
                    SR.Close();

                    var Strings = FirstLine.Split(SectionDelimiter.ToCharArray());
                    if (Strings.Length <= 3)
                    {
                        FileSystem.DeleteFile(target_path);
                        addHeader = true;
                    }
                }
                else
                {
                    addHeader = true;
                }

              


                if (addHeader)
                {
                    // Rows up to the second-to-last get a trailing delimiter and the last row is
                    // added after the loop, so the line has no trailing delimiter; the grid must
                    // have at least one row.
                    for (i = 0; i <= main_screen_grid_dt.Rows.Count - 2; i++)
                    {
                        HeaderLine = HeaderLine + main_screen_grid_dt.Rows[i][0];
                        HeaderLine +=SectionDelimiter;
                    }
                    HeaderLine = HeaderLine + main_screen_grid_dt.Rows[i][0];
                }
                else
                {
                    HeaderLine = "";
                }

                j = 0;
                for (i = 0; i <= main_screen_grid_dt.Rows.Count - 2; i++)
                {
                    if (main_screen_grid_dt.Rows[i][ControllerColumnIndexInMainGrid] != DBNull.Value)
                    {
                        ValuesLine = ValuesLine + main_screen_grid_dt.Rows[i][ControllerColumnIndexInMainGrid];
                    }
                    ValuesLine += SectionDelimiter;
                }
                if (main_screen_grid_dt.Rows[i][ControllerColumnIndexInMainGrid] == DBNull.Value)
                {
                    ValuesLine +=SectionDelimiter;
                }
                else
                {
                    ValuesLine = ValuesLine + main_screen_grid_dt.Rows[i][ControllerColumnIndexInMainGrid];
                }

                // The header is written first, then the values; WriteAllText is called with append
                // set to true, so earlier rows are kept.
                if (!string.IsNullOrEmpty(HeaderLine))
                {
                    FileSystem.WriteAllText(target_path, HeaderLine + Environment.NewLine, true, enc);
                }
                FileSystem.WriteAllText(target_path, ValuesLine + Environment.NewLine, true, enc);
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Utilities", "CollectMainScreen", ex.ToString());
            }
        }

        /// <summary>
        /// Writes collected data with a comma separator to MainScreenData.csv, or with AlarmsOnly
        /// to AlarmData.csv, in target_dir. Both kinds of row start with file version, user mail,
        /// farm, date, time, house name, house number and flock. Main rows then take each grid
        /// row's value from the column indexed by selected_house_ID, and alarm rows append the text
        /// of ControllerAlarmData. There is no try block, so IO and indexing errors reach the
        /// caller.
        /// </summary>
        public static void CollectForMILATRA(string farm_name, string target_dir, int flock_number, int selected_house_ID, string control_name, DataTable main_screen_grid_dt,
                                            object ControllerAlarmData, string FileVersion, string UserMail, bool AlarmsOnly = false)
        {
            string target_main_file = null;
            string target_alarm_file = null;

            int i = 0;

            Encoding enc = null;
            bool addHeader = false;
            string SectionDelimiter = ",";
            string HeaderLine = "File Version" + SectionDelimiter + "User Mail" + SectionDelimiter + "Farm Name" + SectionDelimiter + "Collect Date" + SectionDelimiter + "Collect Time" + SectionDelimiter + "House Name" + SectionDelimiter + "House Number" + SectionDelimiter + "Flock Number" + SectionDelimiter;
            string ValuesLine = FileVersion + SectionDelimiter + UserMail + SectionDelimiter + farm_name + SectionDelimiter + DateTime.Now.ToShortDateString() + SectionDelimiter + DateTime.Now.ToLongTimeString() + SectionDelimiter + control_name + SectionDelimiter + selected_house_ID.ToString() + SectionDelimiter + flock_number.ToString() + SectionDelimiter;
            string MainFileLines = null;
            string AlarmsFileLines = null;


            enc = Encoding.Default;

            if (target_dir.Substring(target_dir.Length - 1) != "\\")
                target_dir += "\\";

            target_main_file = target_dir + "MainScreenData.csv";
            target_alarm_file = target_dir + "AlarmData.csv";
            FileSystem.CreateDirectory(target_dir);

            // The main file gets a header only when CSVCollectFileExist finds no usable file. For
            // alarms it is called with DeleteExist, which deletes any existing alarm file, so the
            // alarm file is recreated with a fresh header on every call and holds only the latest
            // row.
            if (!AlarmsOnly && !CSVCollectFileExist(target_main_file))
            {
                MainFileLines = HeaderLine;
            }
            if (AlarmsOnly && !CSVCollectFileExist(target_alarm_file, true))
            {
                AlarmsFileLines = HeaderLine;
            }

            if (!AlarmsOnly && !string.IsNullOrEmpty(MainFileLines))
            {
                // Header names come from column 0 of every grid row, the last one without a
                // trailing comma and followed by a newline.
                for (i = 0; i <= main_screen_grid_dt.Rows.Count - 2; i++)
                {
                    MainFileLines = MainFileLines + main_screen_grid_dt.Rows[i][0];
                    MainFileLines += SectionDelimiter;
                }
                MainFileLines += main_screen_grid_dt.Rows[i][0] + Environment.NewLine;
            }

            if (AlarmsOnly && !string.IsNullOrEmpty(AlarmsFileLines))
            {
                AlarmsFileLines = AlarmsFileLines + "Alarm Status" + SectionDelimiter + "Alarm Code" + SectionDelimiter + "Alarm Description" + Environment.NewLine;
            }

            if (!AlarmsOnly)
            {
                //Values Line
                MainFileLines += ValuesLine;
                for (i = 0; i <= main_screen_grid_dt.Rows.Count - 2; i++)
                {
                    if (main_screen_grid_dt.Rows[i][selected_house_ID] != DBNull.Value)
                    {
                        MainFileLines = MainFileLines + main_screen_grid_dt.Rows[i][selected_house_ID];
                    }
                    MainFileLines += SectionDelimiter;
                }
                if (main_screen_grid_dt.Rows[i][selected_house_ID] == DBNull.Value)
                {
                    MainFileLines += SectionDelimiter;
                }
                else
                {
                    MainFileLines = MainFileLines + main_screen_grid_dt.Rows[i][selected_house_ID];
                }

                FileSystem.WriteAllText(target_main_file, MainFileLines + Environment.NewLine, true, enc);
            }
            else
            {
                // ControllerAlarmData is joined by string concatenation, so its ToString text is
                // written, and a null adds nothing.
                AlarmsFileLines += ValuesLine + ControllerAlarmData;
                FileSystem.WriteAllText(target_alarm_file, AlarmsFileLines + Environment.NewLine, true, enc);
            }

        }
        /// <summary>
        /// Returns true only when the file exists, has a first line with more than three
        /// comma-separated fields, and DeleteExist is false. An empty file, a short first line or
        /// DeleteExist makes it delete the file and return false, so the caller writes a new
        /// header.
        /// </summary>
        public static bool CSVCollectFileExist(string NameOfFileToCheck, bool DeleteExist = false)
        {
            if (FileSystem.FileExists(NameOfFileToCheck))
            {
                StreamReader SR = File.OpenText(NameOfFileToCheck);
                var FirstLine = SR.ReadLine();
                if (FirstLine == null)
                {
                    SR.Close();
                    FileSystem.DeleteFile(NameOfFileToCheck);
                    return false;
                }


                SR.Close();

                var Strings = FirstLine.Split(',');
                if (Strings.Length <= 3)
                {
                    FileSystem.DeleteFile(NameOfFileToCheck);
                    return false;
                }

                if (DeleteExist)
                {
                    FileSystem.DeleteFile(NameOfFileToCheck);
                    return false;
                }
            }
            else
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// For a character not allowed in folder names, appends the list of forbidden characters to
        /// msg, shows it in the tooltip just below con for ten seconds and returns true. Any other
        /// character returns false without touching the tooltip.
        /// </summary>
        public static bool CheckFolderCharacter(char ch, string msg, Control con, ref ToolTip tool_tip)
        {
            switch (ch)
            {
                case '\\':
                case '/':
                case '*':
                case '?':
                case '\"':
                case '<':
                case '>':
                case '|':
                    msg += "       \\ / : ? " + '\"' + " < > | ";
                    tool_tip.Active = true;
                    tool_tip.Show(msg, con, 5, con.Height + 5, 10000);
                    return true;
                default:
                    return false;

            }
        }
        #endregion

        #region tests
        /// <summary>
        /// The value the search predicates compare against. Every search in the process shares this
        /// one field, so a search must set it right before handing the predicate to Array or List
        /// methods.
        /// </summary>
        public static object SearchedValue
        {
            get
            {
                return mSearchedValue;
            }
            set
            {
                lock (syncLockObj)
                {
                    mSearchedValue = value;
                }
            }
        }
        private static object mSearchedValue;

        /// <summary>
        /// The getter returns the shared list instance, so changes made through it are seen by
        /// every user.
        /// </summary>
        public static List<object> SearchedValueParams
        {
            get
            {
                return mSearchedValueParams;
            }
            set
            {
                lock (syncLockObj)
                {
                    mSearchedValueParams = value;
                }
            }
        }

        /// <summary>
        /// Last value computed by PressureToView.
        /// </summary>
        private static object m_objConvertedValue;

        /// <summary>
        /// Returns the index of the first element that is the very same object as Relay, or -1.
        /// FindRelay compares with object reference equality, so an equal but separately boxed
        /// value is not found.
        /// </summary>
        public static int RelayIndex(object[] RelaysList, object Relay)
        {
            int Index = -1;
            mSearchedValue = Relay;
            Index = Array.FindIndex(RelaysList, (new Predicate<object>(FindRelay)));
            return Index;
        }
        public static bool RelayExist(object[] RelaysList, object Relay)
        {
            if (RelayIndex(RelaysList, Relay) == -1)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Predicate for RelayIndex: matches a non-null item that is the same object as
        /// mSearchedValue.
        /// </summary>
        private static bool FindRelay(object item)
        {
            if (item == null)
            {
                return false;
            }
            else if (item == mSearchedValue)
            {
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// Checks value and may swap in default_value. A null value takes the default and returns
        /// true, or returns false when there is no default. With no invalid_val, non-empty text
        /// returns true, and '0' (or, for an enum default, a numeric zero) is replaced by a
        /// non-zero default: value '0' with default 5 becomes 5. With invalid_val, a match takes
        /// the default or returns false, and anything else returns true. Empty text without
        /// invalid_val takes the default, or returns false when there is none.
        /// </summary>
        public static bool has_valid_value(ref object value, object invalid_val = null, object default_value = null)
        {
            if (value == null)
            {
                if (default_value != null)
                {
                    value = default_value;
                    return true;
                }
                else
                    return false;
            }
            else if ((invalid_val == null) && (!string.IsNullOrEmpty(value.ToString())))
            {
                try
                {
                    if (default_value != null)
                    {
                        if (!default_value.GetType().IsEnum)
                        {
                            if (value.ToString() == "0" && default_value.ToString() != "0")
                            {
                                value = default_value;
                            }
                        }
                        else
                        {
                            if (Simulate.Val(value) == 0 && Simulate.Val(default_value) != 0)
                            {
                                value = default_value;
                            }
                        }
                    }
                    return true;
                }
                catch (Exception ex)
                {
                    return false;
                }
            }
            else if (invalid_val != null)
            {
                if (value == invalid_val)
                {
                    if (default_value != null)
                    {
                        value = default_value;
                        return true;
                    }
                    else
                        return false;
                }
                else
                {
                    return true;
                }
            }
            else if (value == null && default_value == null)
            {
                return false;
            }
            else if (string.IsNullOrEmpty(value.ToString()) && default_value == null)
            {
                return false;
            }
            else if (value == null && default_value != null)
            {
                value =  default_value;
                return true;
            }
            else if (string.IsNullOrEmpty(value.ToString()) && default_value != null)
            {
                value = default_value;
                return true;
            }
            else if (Convert.ToInt32(value) == 0 && default_value != null)
            {
                value =  default_value;
                return true;
            }
            else
                return false;
        }

    /// <summary>
    /// Compares item with the text of mSearchedValue ignoring case; the caller sets mSearchedValue
    /// before searching.
    /// </summary>
    public static bool FindItemInArray(string item)
        {
            if (item == null)
            {
                return false;
            }

            switch (item.GetType().Name)
            {
                case "String":
                    if (item.ToLower() == mSearchedValue.ToString().ToLower())
                    {
                        return true;
                    }
                    break;
                default:
                    if (item == mSearchedValue.ToString())
                    {
                        return true;
                    }
                    break;
            }
            return false;
        }
        /// <summary>
        /// Predicate for Array and List searches. Strings match the text of mSearchedValue ignoring
        /// case, and combo_def items match when grid_row equals mSearchedValue converted to int,
        /// which is how row_is_combo finds a combo row. SiteCollectDefinition, HouseCollectSet and
        /// every other type return false.
        /// </summary>
        public static bool FindItemInArray(object item)
        {
            if (item == null)
            {
                return false;
            }

            switch (item.GetType().Name)
            {
                case "String":
                    if (item.ToString().ToLower() == mSearchedValue.ToString().ToLower())
                    {
                        return true;
                    }
                    break;
                case "combo_def":
                    if (((combo_def)item).grid_row == Convert.ToInt32(mSearchedValue))
                    {
                        return true;
                    }
                    break;
                case "SiteCollectDefinition":
                    break;
                case "HouseCollectSet":
                    break;
            }
            return false;
        }
        /// <summary>
        /// Walks the base types of obj, starting from its direct base, and returns true when one is
        /// named RequiredBaseClassName; 'NONE' means cTable. The object's own type is not checked,
        /// so an instance of exactly cTable gives false. Names are compared without their
        /// namespace.
        /// </summary>
        public static bool IsVelvonoTableObject(object obj, string RequiredBaseClassName = "NONE")
        {
            var BaseClass = obj.GetType().BaseType;
            var BaseNum = 1;
            if (RequiredBaseClassName == "NONE")
            {
                RequiredBaseClassName = "cTable";
            }
            try
            {
                while (BaseClass != null)
                {
                    if (BaseClass.Name == RequiredBaseClassName)
                    {                        
                        return true;
                    }
                    BaseClass = BaseClass.BaseType;
                    BaseNum += 1;
                }
                return false;
            }
            catch (Exception ex)
            {
                return false;
            }

        }
        /// <summary>
        /// Case-insensitive substring test against mSearchedValue: with 'temp' as the searched
        /// value, 'MaxTemp' matches.
        /// </summary>
        public static bool FindPartOfItemInArray(string item)
        {
            if (item == null)
            {
                return false;
            }

            switch (item.GetType().Name)
            {
                case "String":
                    return item.ToLower().Contains(mSearchedValue.ToString().ToLower());
            }
            return false;
        }
        #endregion

        #region Mathamatical Functions
        /// <summary>
        /// Post-increment: returns the old value and adds one, so 3 returns 3 and leaves 4 in the
        /// variable.
        /// </summary>
        public static short increase(ref short value)
        {
            short res = value;
            value = (short)(value + 1);
            return res;
        }
        /// <summary>
        /// Post-decrement clamped at min_value: 5 returns 5 and leaves 4, while 0 with minimum 0
        /// returns 0 and stays 0.
        /// </summary>
        public static short decrease(ref short value, short min_value = 0)
        {
            short res = value;
            value = (short)(value - 1);
            if (value < min_value)
            {
                value = min_value;
            }
            return res;
        }
        /// <summary>
        /// Returns the old value and doubles the variable: 6 returns 6 and leaves 12.
        /// </summary>
        public static int mul2(ref int value)
        {
            int res = value;
            value = value * 2;
            return res;
        }
        #endregion
        
        
        #region CyberCloning Related Functions
        /// <summary>
        /// Returns, as text, an estimated size of obj: '0' for null, and for a primitive the length
        /// of its printed value, so 123 gives '3'. For an array it returns the element size times
        /// the length, so a short[10] gives '20'. For arrays of other value types, the size that
        /// sizeof gives for the last element is used for every element. obj must be null, a
        /// primitive or an array, because any other object reaches the final array cast and throws.
        /// </summary>
        public static string obj_len(object obj)
        {
            Type type = obj?.GetType();
            int single_size = 0;

            if (obj == null)
                return 0.ToString();

            else if (type.IsPrimitive)
            {
                return obj.ToString().Length.ToString();
            }
            else if (type.IsArray)
            {
                switch (type.GetElementType().Name)
                {
                    case "Byte":
                    case "SByte":
                        single_size = 1;
                        break;
                    case "Short":
                    case "UShort":
                    case "Int16":
                    case "UInt16":
                        single_size = 2;
                        break;
                    case "Integer":
                    case "UInteger":
                    case "Int32":
                    case "UInt32":
                    case "Single":
                        single_size = 4;
                        break;
                    case "Int64":
                    case "UInt64":
                    case "Long":
                    case "ULong":
                    case "Double":
                        single_size = 8;
                        break;
                    default:
                        if (type.GetElementType().IsValueType)
                        {
                            int i = 0;
                            Array arr = (Array)obj;

                            for (i = 0; i < arr.Length; i++)
                            {
                                single_size = @sizeof(arr.GetValue(i));
                            }
                        }
                        break;
                }
            }

            return (single_size * ((Array)obj).Length).ToString();
        }
        /// <summary>
        /// Estimates a size by summing over the public fields. Primitive fields count the length of
        /// their printed value, or 1 for a bool; array fields use obj_len; nested and class-typed
        /// fields recurse. A primitive or enum value passed directly counts its printed length, so
        /// 1234 gives 4. A struct holding a short 12, a bool and a byte[4] gives 2 + 1 + 4 = 7.
        /// </summary>
        public static int @sizeof(object obj)
        {
            Type type = obj?.GetType();
            int single_size = 0;
            int total_size = 0;

            if (obj == null)
                return 0;
            else if (type.IsPrimitive)
            {
                return Convert.ToInt32(obj.ToString().Length);
            }
            else if (type.IsEnum)
            {
                return Convert.ToInt32(obj.ToString().Length);
            }
            else
            {
                if (type.GetFields().Length != 0)
                {
                    foreach (var item in type.GetFields())
                    {
                        if (item.GetType().IsPrimitive == true)
                        {
                            total_size = Strings.Len(item);
                        }
                        else if (((FieldInfo)item).FieldType.IsPrimitive == true)
                        {
                            var obj_value = ((FieldInfo)item).GetValue(obj);
                            single_size = obj_value.ToString().Length;
                            if (((FieldInfo)item).GetValue(obj).GetType().Name == "Boolean")
                            {
                                single_size = 1;
                            }
                        }
                        else if (((FieldInfo)item).FieldType.IsArray == true)
                        {
                            var obj_value = ((FieldInfo)item).GetValue(obj);
                            single_size = Convert.ToInt32(obj_len(obj_value));
                        }
                        else if (((FieldInfo)item).FieldType.IsNested == true)
                        {
                            var obj_value = ((FieldInfo)item).GetValue(obj);
                            single_size = @sizeof(obj_value);
                        }
                        else if (((FieldInfo)item).FieldType.IsAnsiClass == true)
                        {
                            var obj_value = ((FieldInfo)item).GetValue(obj);
                            single_size = @sizeof(obj_value);
                        }

                        total_size += single_size;
                    }
                }

                return total_size;
            }
        }
        #endregion

        #region MEMORY DATA RELATED FUNCTIONS
        /// <summary>
        /// Returns the next value of objRecord's public fields that has not been returned yet,
        /// recording returned fields in LastReturnedFields as comma-separated names. A primitive
        /// field is returned once. For an array field, NextIndexToReturn is advanced before
        /// reading, so starting at -1 a three-element array yields elements 0, 1 and 2 over three
        /// calls while the index goes 0, 1 and back to -1. valName holds the name of the last field
        /// visited, and null comes back when nothing new is left.
        /// </summary>
        public static object GetNextValueFromRecord(object objRecord, ref string LastReturnedFields, ref int NextIndexToReturn, ref string valName)
        {
            object Value = null;
            object RecordValue = null;
            string CurrentReturnedField = "";

            foreach (var field in objRecord.GetType().GetFields())
            {
                valName = field.Name;

                if (((FieldInfo)field).FieldType.IsPrimitive == true)
                {
                    CurrentReturnedField = field.Name + ",";
                    Value = ((FieldInfo)field).GetValue(objRecord);                    
                }
                else if (((FieldInfo)field).FieldType.IsArray == true)
                {
                    if (!LastReturnedFields.Contains(field.Name + NextIndexToReturn.ToString() + ","))
                    {
                        RecordValue = ((FieldInfo)field).GetValue(objRecord);
                        if (NextIndexToReturn < ((Array)RecordValue).Length - 1)
                        {
                            NextIndexToReturn = NextIndexToReturn + 1;
                            Value = ((Array)RecordValue).GetValue(NextIndexToReturn);
                            CurrentReturnedField = field.Name + (NextIndexToReturn - 1).ToString() + ",";
                            if (NextIndexToReturn + 1 == ((Array)RecordValue).Length)
                            {
                                NextIndexToReturn = -1;
                            }
                        }
                    }

                }
                if (!LastReturnedFields.Contains(CurrentReturnedField))
                {
                    LastReturnedFields = LastReturnedFields + CurrentReturnedField;
                    return Value;
                }
            }
           
            return null;
        }
        /// <summary>
        /// Adds one column per primitive field of objRecord, with NestedTypeName and '_' in front
        /// when a prefix is given. Columns are typed String, except for fields named GrowthDay or
        /// RecordIndex or containing 'day' in any case, which keep the field's type. An array of
        /// structs recurses per element with the prefix '&lt;field&gt;_&lt;n&gt;', so a field Temp
        /// holding two structs with Min and Max gives Temp_1_Min, Temp_1_Max, Temp_2_Min and
        /// Temp_2_Max. Other arrays give String columns '&lt;field&gt;_1' onward, with the prefix
        /// in front when given. Element 0 decides the branch, so an array field needs a non-null
        /// first element.
        /// </summary>
        public static void AddColumnsFromRecordMembersToDataTable(object objRecord, ref DataTable EmptyDataTable, string NestedTypeName = "")
        {   
            string ColumnName = "";           
            DataColumn NewColumn = null;           
            
            foreach (var field in objRecord.GetType().GetFields())
            {
                if (((FieldInfo)field).FieldType.IsPrimitive == true)
                {
                    string ColumnPrefix = NestedTypeName;
                    if (!string.IsNullOrEmpty(NestedTypeName))
                    {
                        ColumnPrefix = NestedTypeName + "_";
                    }

                    ColumnName = ColumnPrefix + field.Name;
                    if (ColumnName != "GrowthDay" && ColumnName != "RecordIndex" && ColumnName.ToLower() != "day" && !ColumnName.ToLower().Contains("day"))
                    {
                        NewColumn = new DataColumn(ColumnName, Type.GetType("System.String"));
                    }
                    else
                    {
                        NewColumn = new DataColumn(ColumnName, ((FieldInfo)field).FieldType);
                    }
                    EmptyDataTable.Columns.Add(NewColumn);

                }
                else if (((FieldInfo)field).FieldType.IsArray == true)
                {
                    var RecordValue = ((FieldInfo)field).GetValue(objRecord);
                    if (((Array)RecordValue).GetValue(0).GetType().IsValueType)
                    {
                        for(int i = 0, loopTo = ((Array)RecordValue).Length; i < loopTo; i++)
                        {
                            ColumnName = field.Name + "_" + (i + 1).ToString();
                            AddColumnsFromRecordMembersToDataTable(((Array) RecordValue).GetValue(i), ref EmptyDataTable, ColumnName);
                        }
                    }
                    else
                    {
                        for (int i = 0, loopTo = ((Array)RecordValue).Length; i < loopTo; i++)
                        {
                            string ColumnPrefix = NestedTypeName;
                            if (!string.IsNullOrEmpty(NestedTypeName))
                            {
                                ColumnPrefix = NestedTypeName + "_";
                            }
                            ColumnName = ColumnPrefix + field.Name + "_" + (i + 1).ToString();
                            NewColumn = new DataColumn(ColumnName, Type.GetType("System.String"));
                            EmptyDataTable.Columns.Add(NewColumn);
                        }
                    }
                }
            }
            objRecord = null;
        }

        /// <summary>
        /// Appends a combo_def for a grid row to combo_rows, which row_is_combo later searches.
        /// Passing -1 for num_of_combo_items uses the number of values of the enum in
        /// combo_value.type, which is combo_type when one is given.
        /// </summary>
        public static void define_grid_cell_combo(int row_in_grid, int num_of_combo_items, string combo_name, List<object> combo_rows, Type combo_type = null, object kuku = null)
        {            
            int i = 0;
            combo_def combo_value;
            combo_value = new combo_def();
            combo_value.grid_row = row_in_grid;
            combo_value.name = combo_name;

            if (combo_type != null)
            {
                combo_value.type = combo_type;
            }
            if (num_of_combo_items == -1)
            {
                num_of_combo_items = Enum.GetValues(combo_value.type).Length;
            }
            combo_value.nof_combo_rows = num_of_combo_items;

            combo_value.ComboAlreadyAddedToGrid = false;
            if (kuku != null)
            {
                combo_value.kuku = kuku;
            }

            combo_rows.Insert(combo_rows.Count, combo_value);
        }

        /// <summary>
        /// Finds the rows whose key column equals param_name and returns column 1 of the
        /// param_index-th match, or DefaultValue when none match. A param_index beyond the matches
        /// throws, and param_row_number is not set here.
        /// </summary>
        public static object GetValueFromGridByName(datagridTable dg_table, string param_name, int param_index, ref int param_row_number, object DefaultValue)
        {
            object rows = null;

            // Single quotes are doubled because the filter is a DataTable expression with a quoted
            // literal, so a name containing an apostrophe still parses; a null name becomes key =
            // ''.
            DataRow[] param_rows = dg_table.TheDataTable.Select(string.Format("key = '{0}'", param_name?.Replace("'", "''")));

            if (param_rows.Length == 0)
            {
                rows = DefaultValue;
            }
            else
            {
                rows = param_rows[param_index][1];
            }

            return rows;
        }
        public static object GetValueFromGridByName(datagridTable dg_table, string param_name, int param_index, ref int param_row_number)
        {
            return GetValueFromGridByName(dg_table, param_name, param_index, ref param_row_number, null);
        }
        public static object GetValueFromGridByName(datagridTable dg_table, string param_name, int param_index)
        {
            int param_row_number = 0;
            return GetValueFromGridByName(dg_table, param_name, param_index, ref param_row_number, null);
        }
        /// <summary>
        /// Uses the first match and returns null when the key is absent.
        /// </summary>
        public static object GetValueFromGridByName(datagridTable dg_table, string param_name)
        {
            int param_row_number = 0;
            return GetValueFromGridByName(dg_table, param_name, 0, ref param_row_number, null);
        }
        /// <summary>
        /// Same lookup on a plain DataTable, which must have a column named key and at least two
        /// columns.
        /// </summary>
        public static object GetValueFromGridByName(DataTable dt_table, string param_name, int param_index, ref int param_row_number, object DefaultValue)
        {
            object rows = null;

            DataRow[] param_rows = dt_table.Select(string.Format("key = '{0}'", param_name?.Replace("'", "''")));

            if (param_rows.Length == 0)
            {
                rows = DefaultValue;
            }
            else
            {
                rows = param_rows[param_index][1];
            }

            return rows;
        }
        public static object GetValueFromGridByName(DataTable dt_table, string param_name, int param_index, ref int param_row_number)
        {
            return GetValueFromGridByName(dt_table, param_name, param_index, ref param_row_number, null);
        }
        public static object GetValueFromGridByName(DataTable dt_table, string param_name, int param_index)
        {
            int param_row_number = 0;
            return GetValueFromGridByName(dt_table, param_name, param_index, ref param_row_number, null);
        }
        public static object GetValueFromGridByName(DataTable dt_table, string param_name)
        {
            int param_row_number = 0;
            return GetValueFromGridByName(dt_table, param_name, 0, ref param_row_number, null);
        }

        /// <summary>
        /// Returns the position in Rows of the first row whose key equals param_name, or
        /// DefaultValue (null unless given) when none matches.
        /// </summary>
        public static object GetRowNumFromGridByName(datagridTable dg_table, string param_name, int param_index = 0, object DefaultValue = null)
        {
            object param_row_num = null;

            DataRow[] param_rows = dg_table.TheDataTable.Select(string.Format("key = '{0}'", param_name?.Replace("'", "''")));

            if (param_rows.Length == 0)
            {
                param_row_num = DefaultValue;
            }
            else
            {
                param_row_num = dg_table.TheDataTable.Rows.IndexOf(param_rows[0]);
            }

            return param_row_num;
        }


        /// <summary>
        /// Stores row_num in mSearchedValue, then tests the list with FindItemInArray(object),
        /// which matches a combo_def whose grid_row equals that number.
        /// </summary>
        public static bool row_is_combo(int row_num, List<object> combo_rows)
        {
            mSearchedValue = row_num;
            if (combo_rows.Exists((new Predicate<object>(FindItemInArray))))
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// Narrows controller_exist_versions_tables to the entries whose two characters at this
        /// part's offset equal version_part_value, and returns the part value it settled on. The
        /// offset is 0, 2 or 4 from VersionPartIndex. With get_last it takes the last entry
        /// instead, and a single entry simply yields its own part, or 0 when it is too short. In
        /// the multi-entry case, entries shorter than the offset are kept. When nothing matches and
        /// the value is above zero, it retries with the value minus one, so asking for major 4
        /// among 020100, 020300 and 030000 falls back to 3.
        /// </summary>
        public static short GetLastVersionPart(VersionPart version_part, short version_part_value, ref List<string> controller_exist_versions_tables, bool get_last = false)
        {
            string tab_value = null;
            List<string> sel_tablesInfo = new List<string>();
            short res = version_part_value;
            short start_index = VersionPartIndex[(int)version_part];

            if (get_last)
            {
                tab_value = controller_exist_versions_tables[controller_exist_versions_tables.Count - 1];
                res = Convert.ToInt16(Simulate.Val(tab_value.Substring(start_index, 2)));
                sel_tablesInfo.Add(controller_exist_versions_tables[controller_exist_versions_tables.Count - 1]);
                controller_exist_versions_tables = sel_tablesInfo;
                return res;
            }
            else
            {
                if (controller_exist_versions_tables.Count == 1)
                {
                    if (start_index >= controller_exist_versions_tables[0].Length)
                    {
                        return 0;
                    }

                    res = Convert.ToInt16(Simulate.Val(controller_exist_versions_tables[0].Substring(start_index, 2)));
                    return res;
                }
                else
                {
                    foreach (var str in controller_exist_versions_tables)
                    {
                        tab_value = str;
                        if (start_index >= str.Length)
                        {
                            sel_tablesInfo.Add(str);
                        }
                        else
                        {
                            if (Simulate.Val(str.Substring(start_index, 2)) == version_part_value)
                            {
                                sel_tablesInfo.Add(str);
                            }
                        }
                    }

                    if (sel_tablesInfo.Count > 0)
                    {
                        controller_exist_versions_tables = sel_tablesInfo;
                    }

                    if (sel_tablesInfo.Count == 0)
                    {
                        if (version_part_value > 0)
                        {
                            //Try to look on previouse value
                            res = GetLastVersionPart(version_part, (short)(version_part_value - 1), ref controller_exist_versions_tables, false);
                        }
                    }

                    return res;
                }
            }
        }
        /// <summary>
        /// Resolves a requested major.minor.revision to the closest available version and formats
        /// it as '02_03_00'. With entries 020100, 020300 and 030000, asking for 2.3.5 keeps 020300
        /// and returns 02_03_00, because a single remaining entry yields its own revision. Asking
        /// for 4.0.0 falls back to major 3; since that differs from the request, minor and revision
        /// come from the last remaining entry, giving 03_00_00.
        /// </summary>
        public static string GetLastVersionInVersionRange(byte version_major, byte version_minor, byte version_revision, List<string> controller_exist_versions_tables)
        {
            string sel_tab_value = null;
            bool force_get_last_minor_rev = false;

            //0-1
            short version_part_value = GetLastVersionPart(VersionPart.ControllerMajor, version_major, ref controller_exist_versions_tables);
            if (version_part_value != version_major)
            {
                force_get_last_minor_rev = true;
            }

            version_major = (byte)version_part_value;

            //2-3
            version_minor = (byte)GetLastVersionPart(VersionPart.ControllerMinor, version_minor, ref controller_exist_versions_tables, force_get_last_minor_rev);

            //4-5
            version_revision = (byte)GetLastVersionPart(VersionPart.ControllerRevision, version_revision, ref controller_exist_versions_tables, force_get_last_minor_rev);
            sel_tab_value = string.Format("{0:00}", version_major) + "_" + string.Format("{0:00}", version_minor) + "_" + string.Format("{0:00}", version_revision);            
            return sel_tab_value;
        }
        /// <summary>
        /// Makes TargetLongestA the longer of the two lists, swapping the two references when B is
        /// longer. CommonList is set to that longer list with the shorter list's missing items
        /// appended. CommonList is the same list object as TargetLongestA, not a copy, so the
        /// appended items also appear in TargetLongestA: for [1,2] and [2,3,4], the targets become
        /// [2,3,4,1] and [1,2].
        /// </summary>
        public static void SetTheLongestList(ref List<object> TargetLongestA, ref List<object> TargetShortedB, ref List<object> CommonList)
        {
            List<object> TempLongestA = null;
            List<object> TempShortedB = null;

            if (CommonList == null)
            {
                CommonList = new List<object>();
            }
            TempLongestA = TargetLongestA;
            TempShortedB = TargetShortedB;
            if (TempShortedB.Count > TempLongestA.Count)
            {
                TempLongestA = TempShortedB;
                TempShortedB = TargetLongestA;

                TargetLongestA = TempLongestA;
                TargetShortedB = TempShortedB;
            }

            CommonList = TempLongestA;
            for (int i = 0; i < TempShortedB.Count; i++)
            {
                if (!TempLongestA.Contains(TempShortedB[i]))
                {
                    CommonList.Add(TempShortedB[i]);
                }
            }
        }

        /// <summary>
        /// Works on list copies, so the caller's arrays keep their contents and only CommonList
        /// receives the merged array.
        /// </summary>
        public static void SetTheLongestList(ref object[] TargetLongestA, ref object[] TargetShortedB, ref object[] CommonList)
        {
            var TempLongestA = TargetLongestA.ToList();
            var TempShortedB = TargetShortedB.ToList();
            List<object> TempCommonList = new List<object>();

            SetTheLongestList(ref TempLongestA, ref TempShortedB, ref TempCommonList);

            CommonList = TempCommonList.ToArray();
        }
        /// <summary>
        /// Splits both strings and merges them as above. It then rebuilds TargetLongestA as the
        /// longer list plus the missing items and TargetShortedB as the shorter list, and appends
        /// the merged items to whatever CommonList already holds. With 'a,b', 'b,c,d' and an empty
        /// CommonList, the results are 'b,c,d,a', 'a,b' and 'b,c,d,a'.
        /// </summary>
        public static void SetTheLongestList(ref string TargetLongestA, ref string TargetShortedB, ref string CommonList, string Delimiter)
        {
            List<object> TempLongestA =  new List<object>(TargetLongestA.Split(Delimiter.ToCharArray()));
            List<object> TempShortedB = new List<object>( TargetShortedB.Split(Delimiter.ToCharArray()));
            List<object> TempCommonList = new List<object>();

            SetTheLongestList(ref TempLongestA, ref TempShortedB, ref TempCommonList);

            TargetLongestA = "";
            TargetShortedB = "";

            foreach (string ParameterNameLongest in TempLongestA)
            {
                if (!string.IsNullOrEmpty(TargetLongestA))
                {
                    TargetLongestA += Delimiter;
                }
                TargetLongestA += ParameterNameLongest;
            }

            foreach (string ParameterNameShort in TempShortedB)
            {
                if (!string.IsNullOrEmpty(TargetShortedB))
                {
                    TargetShortedB += Delimiter;
                }
                TargetShortedB += ParameterNameShort;
            }

            foreach (string ParameterNameCommon in TempCommonList)
            {
                if (!string.IsNullOrEmpty(CommonList))
                {
                    CommonList += Delimiter;
                }
                CommonList += ParameterNameCommon;
            }
        }
        #endregion
        #region Data table functions
        /// <summary>
        /// Fills a new row by column position, using the DefaultTableFields values as indexes, so
        /// the table must already have its columns in that enum's order. DisposeObject afterwards
        /// only clears the local reference; the row stays in the table.
        /// </summary>
        public static void AddRowToMDTTable(ref DataTable TheMDTTable, string FieldName, string HeaderText = "",
         string DisplayFormat = "", string EditFormat = "",
         int MinValue = 0, int MaxValue = 0,
         MDT_DataTypes DataType = MDT_DataTypes.DT_String,
         MDT_FieldTypes FieldType = MDT_FieldTypes.FT_Text,
         MDT_UnitTypes UnitType = MDT_UnitTypes.UT_Text,
         string KeyPadType = "", string KayPadTitle = "", string ListOfValues = "",
         string DefaultValue = "", bool IsReadOnly = false, bool IsMandatory = true)
        {
            DataRow NewRow = TheMDTTable.NewRow();
            NewRow[(int) DefaultTableFields.FieldName] = FieldName;
            NewRow[(int)DefaultTableFields.DisplayFormat] = DisplayFormat;
            NewRow[(int) DefaultTableFields.EditFormat] = EditFormat;
            NewRow[(int) DefaultTableFields.MinValue] = MinValue;
            NewRow[(int) DefaultTableFields.MaxValue] = MaxValue;
            NewRow[(int)DefaultTableFields.DefaultValue]= DefaultValue;
            
            NewRow[(int) DefaultTableFields.DataType] = DataType;
            NewRow[(int)DefaultTableFields.FieldType] = FieldType;
            NewRow[(int)DefaultTableFields.UnitType] = UnitType;
            NewRow[(int)DefaultTableFields.IsMandatory] = IsMandatory;
            NewRow[(int)DefaultTableFields.KeyPadType]= KeyPadType;
            NewRow[(int)DefaultTableFields.KayPadTitle] = KayPadTitle;           
            NewRow[(int)DefaultTableFields.ListOfValues] = ListOfValues;
            NewRow[(int)DefaultTableFields.IsReadOnly] = IsReadOnly;
            NewRow[(int)DefaultTableFields.HeaderText] = HeaderText;

            TheMDTTable.Rows.Add(NewRow);
            DisposeObject(ref NewRow);
        }
        /// <summary>
        /// Same column layout, with every value taken from the FieldMetaData object.
        /// </summary>
        public static void AddRowToMDTTable(ref DataTable TheMDTTable, FieldMetaData MetaData)
        {
            DataRow NewRow = TheMDTTable.NewRow();
            NewRow[(int)DefaultTableFields.FieldName] = MetaData.FieldName;
            NewRow[(int)DefaultTableFields.DisplayFormat] = MetaData.DisplayFormat;
            NewRow[(int)DefaultTableFields.EditFormat] = MetaData.EditFormat;
            NewRow[(int)DefaultTableFields.MinValue] = MetaData.MinValue;
            NewRow[(int)DefaultTableFields.MaxValue] = MetaData.MaxValue;
            NewRow[(int)DefaultTableFields.DefaultValue] = MetaData.DefaultValue;

            NewRow[(int)DefaultTableFields.DataType] = MetaData.DataType;
            NewRow[(int)DefaultTableFields.FieldType] = MetaData.FieldType;
            NewRow[(int)DefaultTableFields.UnitType] = MetaData.UnitType;
            NewRow[(int)DefaultTableFields.IsMandatory] = MetaData.IsMandatory;
            NewRow[(int)DefaultTableFields.KeyPadType] = MetaData.KeyPadType;
            NewRow[(int)DefaultTableFields.KayPadTitle] = MetaData.KayPadTitle;
            NewRow[(int)DefaultTableFields.ListOfValues] = MetaData.ListOfValues;
            NewRow[(int)DefaultTableFields.IsReadOnly] = MetaData.IsReadOnly;
            NewRow[(int)DefaultTableFields.HeaderText] = MetaData.HeaderText;
                        
            TheMDTTable.Rows.Add(NewRow);
            DisposeObject(ref NewRow);
        }
        /// <summary>
        /// Adds an error row holding the code, the current time as text and
        /// GeneralErrorDesvription. For any code other than NONE_ERROR, and only with a language
        /// collection, the description and correction columns are filled from entries keyed by the
        /// code name and by the code name plus 'MSG'. Each is looked up once with
        /// Generics.Lang.ENGLISH and once with the collection's default, and the given description
        /// is then replaced.
        /// </summary>
        public static void AddRowToErrorTable(ref DataTable ErrorTable, RNBL_ERRORS_CODES ErrorCode, LanguageCollection Lang, string GeneralErrorDesvription = "")
        {
            DataRow NewRow = ErrorTable.NewRow();
            NewRow[(int) DefaultErrorFields.ErrorCode] = ErrorCode;
            NewRow[(int) DefaultErrorFields.ErrorDateTime] = DateTime.Now.ToString();
            NewRow[(int)DefaultErrorFields.ErrorFullDescription] = GeneralErrorDesvription;         
            if (ErrorCode != RNBL_ERRORS_CODES.NONE_ERROR)
            {
                if (Lang != null)
                {
                    NewRow[(int)DefaultErrorFields.ErrorFullDescription] = Lang[ErrorCode.ToString(), Generics.Lang.ENGLISH];
                    NewRow[(int)DefaultErrorFields.ErrorDescriptionEnglish] = Lang[ErrorCode.ToString()];
                    NewRow[(int)DefaultErrorFields.ErrorCorrectionLocal] = Lang[ErrorCode.ToString() + "MSG", Generics.Lang.ENGLISH];
                    NewRow[(int)DefaultErrorFields.ErrorCorrectionEnglish] = Lang[ErrorCode.ToString() + "MSG"];
                }
            }
            ErrorTable.Rows.Add(NewRow);
            DisposeObject(ref NewRow);
        }
        /// <summary>
        /// Only when some field holds a comma are the fields with commas stripped of quote marks at
        /// both ends: a quoted a,b becomes a,b, while a quoted x keeps its quotes.
        /// </summary>
        public static void RemoveCSVAddedQuotationMarks(ref string[] fields)
        {
            if (fields.Any(line => line.Contains(SIGN_COMMA))) //Contains the comma that delimits the sections.
            {
                for (int count = 0; count < fields.Length; count++)
                {
                    if (fields[count].Contains(SIGN_COMMA))
                    {
                        fields[count] = fields[count].Trim(SIGN_QUOTEMARK);
                    }
                }
            }
        }
        #endregion        
        #region Reflection and Serialization functions

        /// <summary>
        /// True when the runtime type of oObject has a public method with that name. GetMethod
        /// throws AmbiguousMatchException when several public overloads share the name.
        /// </summary>
        public static bool HasMethod<T>(T oObject, string MethodName)
        {
            if ((oObject == null) || string.IsNullOrEmpty(MethodName))
            {
                return false;
            }

            return oObject.GetType().GetMethod(MethodName) != null;
        }
        #endregion
        #region regional format
        /// <summary>
        /// Returns MM/dd/yyyy when the short date pattern of a new DateTimeFormatInfo contains
        /// 'm/d' in any case, and dd/MM/yyyy otherwise.
        /// </summary>
        public static string GetGegionalDateFormat()
        {
            DateTimeFormatInfo dtinfo = new DateTimeFormatInfo();
            if (dtinfo.ShortDatePattern.ToLower().Contains("m/d"))
            {
                return "MM/dd/yyyy";
            }
            else
            {
                return "dd/MM/yyyy";
            }
        }
        /// <summary>
        /// Turns a minute count into HH:MM, so 75 gives 01:15 and 605 gives 10:05. Time must hold a
        /// boxed int, because the unboxing cast rejects other numeric types. Hours are not wrapped
        /// at 24, so 1500 gives 25:00.
        /// </summary>
        public static object FromNumToTime(object Time)
        {
            int hour = 0;
            int minutes = 0;

            string Str_hour = null;
            string Str_minutes = null;
            hour = (int)Time / 60;
            minutes = (int)Time %  60;

            if (hour >= 10)
            {
                Str_hour = hour.ToString();
            }
            else
            {
                Str_hour = "0" + Convert.ToString(hour.ToString()).Trim(' ');
            }
            if (minutes >= 10)
            {
                Str_minutes = minutes.ToString();
            }
            else
            {
                Str_minutes = "0" + Convert.ToString(minutes.ToString()).Trim(' ');
            }

            return Str_hour.Trim(' ') + ":" + Str_minutes.Trim(' ');
        }
        /// <summary>
        /// Short overload with the same result, so 90 gives 01:30.
        /// </summary>
        public static string FromNumToTime(short Time)
        {
            int hour = 0;
            int minutes = 0;

            string Str_hour = null;
            string Str_minutes = null;
            hour = Time / 60;
            minutes = Time % 60;

            if (hour >= 10)
            {
                Str_hour = hour.ToString();
            }
            else
            {
                Str_hour = "0" + Convert.ToString(hour.ToString()).Trim(' ');
            }
            if (minutes >= 10)
            {
                Str_minutes = minutes.ToString();
            }
            else
            {
                Str_minutes = "0" + Convert.ToString(minutes.ToString()).Trim(' ');
            }

            return Str_hour.Trim(' ') + ":" + Str_minutes.Trim(' ');
        }

        /// <summary>
        /// Decodes a packed date-time: bits 0-4 seconds, 5-10 minutes, 11-15 hours, 16-20 day,
        /// 21-24 month, and 25-31 the year minus 1980. Zero gives an empty string, and for parts
        /// after Date_only in Date_Part, an out-of-range year, month or day also gives an empty
        /// string. Time parts are zero-padded except in All, so 10:30:07 on 15 March 2024 gives
        /// 10:30:07 for Time_Only and 15\3\2024 10:30:7 for All. Date_only returns a DateTime's
        /// default ToString text, midnight included.
        /// </summary>
        public static object FromDosTimeFormatToTime(long Time, Date_Part part_to_show)
        {
            if (Time == 0)
            {
                return "";
            }
            else
            {
                Int16 seconds = (short)(Time & 31);
                Int16 minutes = (short)(Time >> 5 & 63);
                Int16 hours = (short)(Time >> 11 & 31);
                Int16 day_of_month = (short)(Time >> 16 & 31);

                long month = Time >> 21 & 15;
                long year = (Time >> 25 & 127) + 1980L;
                if (part_to_show > Date_Part.Date_only)
                {
                    if ((int) Convert.ToInt64(year) <= 0)
                    {
                        return "";
                    }
                    if ((int) Convert.ToInt64(month) >= 13 || (int) Convert.ToInt64(month) <= 0)
                    {
                        return "";
                    }
                    if (day_of_month > 31 || day_of_month <= 0)
                    {
                        return "";
                    }
                }


                string Str_minutes = null;
                string Str_hours = null;
                string Str_day_of_month = null;
                string Str_month = null;
                string Str_seconds = null;
                if (seconds.ToString().Length == 1)
                {
                    Str_seconds = "0";
                }
                if (minutes.ToString().Length == 1)
                {
                    Str_minutes = "0";
                }
                if (hours.ToString().Length == 1)
                {
                    Str_hours = "0";
                }
                if (day_of_month.ToString().Length == 1)
                {
                    Str_day_of_month = "0";
                }
                if (month.ToString().Length == 1)
                {
                    Str_month = "0";
                }

                string StringToReturn = "";
                switch (part_to_show)
                {
                    case Date_Part.All:
                        StringToReturn = ($"{day_of_month}\\{month}\\{year} {hours}:{minutes}:{seconds}");
                        break;
                    case Date_Part.Date_only:
                        System.DateTime xd = new System.DateTime((int) Convert.ToInt64(year), (int) Convert.ToInt64(month), (int) day_of_month);
                        StringToReturn = xd.ToString();
                        break;
                    case Date_Part.Day_Only:
                        StringToReturn = (day_of_month).ToString();
                        break;
                    case Date_Part.Day_Time:
                        StringToReturn = ($"{day_of_month} {Str_hours}{hours}:{Str_minutes}{minutes}:{Str_seconds}{seconds}");
                        break;
                    case Date_Part.Day_Time_Without_Seconds:
                        StringToReturn = ($"{day_of_month} {Str_hours}{hours}:{Str_minutes}{minutes}");
                        break;
                    case Date_Part.Time_Only:
                        StringToReturn = ($"{Str_hours}{hours}:{Str_minutes}{minutes}:{Str_seconds}{seconds}");
                        break;
                    case Date_Part.Time_Without_Seconds:
                        StringToReturn = ($"{Str_hours}{hours}:{Str_minutes}{minutes}");
                        break;
                    case Date_Part.Year:
                        StringToReturn = (year).ToString();
                        break;
                    case Date_Part.Year_Month:
                        StringToReturn = month.ToString() + "\\" + year.ToString();
                        break;
                                    
                }

                return StringToReturn;
            }
        }
        /// <summary>
        /// Returns only HH:MM from the same packed layout, for example 10:30, with no zero or range
        /// checks.
        /// </summary>
        public static object FromDosTimeFormatToTime(long Time)
        {
            Int16 seconds = (short)(Time & 31);
            Int16 minutes = (short)(Time >> 5 & 63);
            Int16 hours = (short)(Time >> 11 & 31);
            Int16 day_of_month = (short)(Time >> 16 & 31);
            long month = Time >> 21 & 15;
            long year = (Time >> 25 & 127) + 1980;

            
            string Str_minutes = null;
            string Str_hours = null;
            string Str_day_of_month = null;
            string Str_month = null;
            if (minutes.ToString().Length == 1)
            {
                Str_minutes = "0";
            }
            if (hours.ToString().Length == 1)
            {
                Str_hours = "0";
            }
            if (day_of_month.ToString().Length == 1)
            {
                Str_day_of_month = "0";
            }
            if (month.ToString().Length == 1)
            {
                Str_month = "0";
            }
            string StringToReturn = "";
            StringToReturn = Str_hours + hours + ":" + Str_minutes + minutes;


            return StringToReturn;
        }

        /// <summary>
        /// Converts minutes with a fraction of a minute into HH:MM:SS, so 75.25 gives 01:15:15. The
        /// minute is Time % 60 rounded by Convert.ToInt32; at a fraction of .5 or more the half is
        /// taken off first so the minute does not round up, so 75.5 gives 01:15:30. A minute of 60
        /// becomes 0, and the seconds are Time × 60, rounded, modulo 60.
        /// </summary>
        public static string FromNumToTime_sec(ref float Time )
        { 
            int hour = 0, minutes = 0, seconds = 0;
            try
            {
                hour = (int)Time / 60;
                minutes = Convert.ToInt32(Time % 60);
                if (Time - (int)Time >= 0.5)
                    minutes = Convert.ToInt32((Time - 0.5) % 60);
                if (minutes == 60)
                    minutes = 0;
                seconds = (Convert.ToInt32(Time * 60) % 60);
                string retVal = string.Format("{0:00}", hour).Trim(' ') + ":" + string.Format("{0:00}", minutes).Trim(' ') + ":" + string.Format("{0:00}", seconds).Trim(' ');
                return retVal;
            }
        catch (Exception ex)
        {
            return "00:00:00";
        }
    }


    /// <summary>
    /// Reverses FromNumToTime_sec for HH:MM:SS text: hours × 60 plus minutes plus seconds / 60, so
    /// '01:15:30' gives 75.5. Zero seconds leave the last part out. Hours must be the first two
    /// characters and the minutes the two characters starting at position 3.
    /// </summary>
    public static float FromTimeHHMMSS_ToNum(ref string Time)
    {            
        float result = 0;
            if (Simulate.Val(Time.Substring(Time.Length - 2)) > 0)
            result = (float)(Simulate.Val(Time.Substring(0, 2)) * 60 + Simulate.Val(Time.Substring(3, 2)) + (Simulate.Val(Time.Substring(Time.Length - 2)) / 60));
            else
                result = (float)((Simulate.Val(Time.Substring(0, 2)) * 60) + Simulate.Val(Time.Substring(3, 2)));
        
        return result;
    }
        /// <summary>
        /// Reads HH:MM text into minutes from its first two and last two characters, so '01:15'
        /// gives 75.
        /// </summary>
        public static short FromTimeToNum(string Time)
        {
            return Convert.ToInt16(Simulate.Val(Time.Substring(0, 2)) * 60 + Simulate.Val(Time.Substring(Time.Length - 2)));        
        }
        
        /// <summary>
        /// Returns 0 for null or empty text; otherwise returns the hour, minute or seconds part of
        /// a colon-separated time. Seconds are 0 when there is no third part, so '7:05' gives 7, 5
        /// and 0. A part above 255, or one that is not a number, throws from Convert.ToByte.
        /// </summary>
        public static byte ParseTimeString(string time, Time_Part time_part)
        {            
            if (time == null)
            {
                return 0;
            }
            if (string.IsNullOrEmpty(time))
            {
                return 0;
            }

            switch (time_part)
            {
                case Time_Part.Hour:
                    return FromTimeToHour(time);
                case Time_Part.Minute:
                    return FromTimeToMinute(time);
                case Time_Part.Seconds:
                    return FromTimeToSeconds(time);                    
            }
            return 0;
        }

        public static byte FromTimeToHour(string Time)
        {
            byte hour = Convert.ToByte((Time.Split(':'))[0]);
            return hour;
        }
        public static byte FromTimeToMinute(string Time)
        {
            byte Minute = Convert.ToByte((Time.Split(':'))[1]);
            return Minute;
        }
        public static byte FromTimeToSeconds(string Time)
        {
            if (Time.Split(':').Length == 3)
            {
                byte Secondss = Convert.ToByte((Time.Split(':'))[2]);
                return Secondss;
            }
            return 0;
        }

        /// <summary>
        /// Reads month/day/year text: '3/15/2024' gives month 3, day 15 and year 24, the year being
        /// its last two digits. Null or empty text, or any other Date_Part, gives 0.
        /// </summary>
        public static byte ParseDateString(string date_str, Date_Part date_part)
        {
            if (date_str == null)
            {
                return 0;
            }
            if (string.IsNullOrEmpty(date_str))
            {
                return 0;
            }

            switch (date_part)
            {
                case Date_Part.Day:
                    return FromDateToDay(date_str);
                case Date_Part.Month:
                    return FromDateToMonth(date_str);
                case Date_Part.Year:
                    return FromDateToYear(date_str);

            }

            return 0;
        }
        public static byte FromDateToMonth(string _Date)
        {
            byte Month = Convert.ToByte((_Date.Split('/'))[0]);
            return Month;
        }
        public static byte FromDateToDay(string _Date)
        {
            byte Day = Convert.ToByte((_Date.Split('/'))[1]);
            return Day;
        }
        public static byte FromDateToYear(string _Date)
        {
            byte Year = Convert.ToByte(Convert.ToString((_Date.Split('/'))[2]).Substring(Convert.ToString((_Date.Split('/'))[2]).Length - 2));
            return Year;
        }

        /// <summary>
        /// Normalizes a typed time to HH:MM, or puts OldValue back into Value and returns it on any
        /// failure. A leading '-' is rejected. The first ':' is removed, then the digits are read
        /// by length: '9' gives 00:09, '45' gives 00:45, '125' gives 12:05, and '1230' or '12:30'
        /// gives 12:30. Hours above 23, minutes above 59, a last digit above 5 in a three-digit
        /// entry, and lengths beyond five all fail.
        /// </summary>
        public static object Check_Time(ref object Value, ref object OldValue, string str_Renamed = "Value must be in range 00:00 ... 23:59")
        {
            object Val1, Val2, retVal;
            Val1 = null;
            Val2 = null;
            bool ChecFail = false;
            int ColonLocation = 0;
            retVal = new object();
            string New_Val = null;
            try
            {
                if ((Value.ToString().Substring(0, 1)) == "-")
                {
                    Value = OldValue;
                    return Value;
                }

                ColonLocation = Value.ToString().IndexOf(":") + 1;
                if (ColonLocation > 0)
                {
                    New_Val = Value.ToString().Substring(0, ColonLocation - 1);
                    New_Val += (Value.ToString().Substring(ColonLocation));
                    Value = New_Val;
                }

                
                if (Simulate.IsNumeric(Value) == false && Value != (object)":")
                {
                    Value = OldValue;
                    return Value;
                }
                
                switch (Value.ToString().Length)
                {
                    case 1:
                        Value = "00" + ":" + string.Format("{0:00}", Convert.ToInt32(Value));
                        break;

                    case 2:
                        if (Convert.ToInt32(Value) > 59)
                        {
                            Value = OldValue;
                            ChecFail = true;
                        }
                        Value = "00" + ":" + string.Format("{0:00}", Convert.ToInt32(Value));
                        break;

                    case 3:
                        Val1 = Value.ToString().Substring(0, 2);
                        Val2 = Value.ToString().Substring(Value.ToString().Length - 1);
                        if (Convert.ToInt32(Val1) > 23)
                        {
                            Val1 = OldValue;
                            ChecFail = true;
                        }
                        if (Convert.ToInt32(Val2) > 5)
                        {
                            Val2 = OldValue;
                            ChecFail = true;
                        }

                        Value = string.Format("{0:00}", Convert.ToInt32(Val1)) + ":" + string.Format("{0:00}", Convert.ToInt32(Val2));
                        break;

                    case 4:
                        if (Value.ToString().Substring(2, 1) == ":")
                        {
                            Val1 = Value.ToString().Substring(0, 2);
                            Val2 = Value.ToString().Substring(Value.ToString().Length - 1);
                        }
                        else
                        {
                            Val1 = Value.ToString().Substring(0, 2);
                            Val2 = Value.ToString().Substring(Value.ToString().Length - 2);
                        }
                        if (Convert.ToInt32(Val1) > 23)
                        {
                            Val1 = "00";
                            ChecFail = true;
                        }
                        if (Convert.ToInt32(Val2) > 59)
                        {
                            Val2 = "00";
                            ChecFail = true;
                        }

                        Value = string.Format("{0:00}", Convert.ToInt32(Val1)) + ":" + string.Format("{0:00}", Convert.ToInt32(Val2));
                        break;

                    case 5:
                        if (Value.ToString().Substring(2, 1) == ":")
                        {
                            Val1 = Value.ToString().Substring(0, 2);
                            Val2 = Value.ToString().Substring(Value.ToString().Length - 2);
                        }
                        else
                        {
                            Value = OldValue;
                            return Value;
                        }
                        if (Convert.ToInt32(Val1) > 23)
                        {
                            Val1 = "00";
                            ChecFail = true;
                        }
                        if (Convert.ToInt32(Val2) > 59)
                        {
                            Val2 = "00";
                            ChecFail = true;
                        }

                        Value = string.Format("{0:00}", Convert.ToInt32(Val1)) + ":" + string.Format("{0:00}", Convert.ToInt32(Val2));
                        break;

                    default:
                        ChecFail = true;
                        break;

                }

                if (ChecFail == true)
                {
                    Value = OldValue;
                }

                retVal = Value;
            }
            catch
            {
                Value = OldValue;
                retVal = Value;
            }
            return retVal;
        }



        /// <summary>
        /// Normalizes a typed duration or time to HH:MM:SS and restores OldValue on failure.
        /// Digit-only entries are read from the right: '5' gives 00:00:05, '1230' gives 00:12:30
        /// and '123045' gives 12:30:45. Entries with colons must already be complete: '12:30' is
        /// read as minutes and seconds (00:12:30), and '1:30:45' and '12:30:45' are kept; other
        /// colon placements fail. A value above 59 in a minute or second slot, or above 23 in a
        /// two-digit hour, fails.
        /// </summary>
        public static object Check_Time_HH_MM_SS(ref object Value, ref object OldValue)
        {
            string Str_renamed;
            object Val1, Val2, Val3, retVal;
            Str_renamed = null;
            Val1 = null;
            Val2 = null;
            Val3 = null;
            bool ChecFail = false;

            try
            {
                Str_renamed = "Value must be in range 00:00:00 ... 23:59:59";
                switch (Value.ToString().Length)
                {
                    case 1:
                        Value = "00:00:0" + Value;
                        break;

                    case 2:
                        if (Value.ToString().IndexOf(":") + 1 > 0)
                        {
                            ChecFail = true;
                            break;
                        }
                        if (Convert.ToInt32(Value) > 59)
                        {
                            Value = OldValue;
                            ChecFail = true;
                        }
                        Value = "00:00:" + Value;
                        break;

                    case 3:
                        if (Value.ToString().IndexOf(":") + 1 > 0)
                        {
                            ChecFail = true;
                            break;
                        }
                        Val1 = Value.ToString().Substring(0, 2);
                        Val2 = Value.ToString().Substring(Value.ToString().Length - 1);
                        if (Convert.ToInt32(Val1) > 59)
                        {
                            Val1 = OldValue;
                            ChecFail = true;
                        }
                        if (Convert.ToInt32(Val2) > 5)
                        {
                            Val2 = OldValue;
                            ChecFail = true;
                        }

                        Value = "00" + ":" + Val1 + ":" + Val2;
                        break;

                    case 4:
                        if (Value.ToString().IndexOf(":") + 1 > 0)
                        {
                            ChecFail = true;
                            break;
                        }
                        Val1 = Value.ToString().Substring(0, 2);
                        Val2 = Value.ToString().Substring(Value.ToString().Length - 2);
                        if (Convert.ToInt32(Val1) > 59)
                        {
                            Val1 = OldValue;
                            ChecFail = true;
                        }
                        if (Convert.ToInt32(Val2) > 59)
                        {
                            Val2 = OldValue;
                            ChecFail = true;
                        }

                        Value = "00" + ":" + Val1 + ":" + Val2;
                        break;

                    case 5:
                        if (Value.ToString().IndexOf(":") != -1 && Value.ToString().Substring(2, 1) == ":")
                        {
                            Val1 = Value.ToString().Substring(0, 2);
                            Val2 = Value.ToString().Substring(Value.ToString().Length - 2);
                            if (Convert.ToInt32(Val1) > 59)
                            {
                                Val1 = "00";
                                ChecFail = true;
                            }
                            if (Convert.ToInt32(Val2) > 59)
                            {
                                Val2 = "00";
                                ChecFail = true;
                            }

                            Value = "00:" + Val1 + ":" + Val2;
                        }
                        else if (Value.ToString().IndexOf(":") + 1 > 0)
                        {
                            ChecFail = true;
                        }
                        else
                        {
                            Val1 = Value.ToString().Substring(0, 1);
                            Val2 = Value.ToString().Substring(1, 2);
                            Val3 = Value.ToString().Substring(Value.ToString().Length - 2);
                            if (Convert.ToInt32(Val2) > 59)
                            {
                                Val2 = "00";
                                ChecFail = true;
                            }
                            if (Convert.ToInt32(Val3) > 59)
                            {
                                Val3 = "00";
                                ChecFail = true;
                            }

                            Value = Val1 + ":" + Val2 + ":" + Val3;
                        }
                        break;

                    case 6:
                        if (Value.ToString().IndexOf(":") + 1 > 0)
                        {
                            ChecFail = true;
                            break;
                        }
                        Val1 = Value.ToString().Substring(0, 2);
                        Val2 = Value.ToString().Substring(2, 2);
                        Val3 = Value.ToString().Substring(Value.ToString().Length - 2);
                        if (Convert.ToInt32(Val1) > 23)
                        {
                            Val1 = "00";
                            ChecFail = true;
                        }
                        if (Convert.ToInt32(Val2) > 59)
                        {
                            Val2 = "00";
                            ChecFail = true;
                        }
                        if (Convert.ToInt32(Val3) > 59)
                        {
                            Val3 = "00";
                            ChecFail = true;
                        }

                        Value = Val1 + ":" + Val2 + ":" + Val3;
                        break;

                    case 7:
                        if (Value.ToString().IndexOf(":") != -1 && Value.ToString().Substring(1, 1) == ":")
                        {
                            Val1 = Value.ToString().Substring(0, 1);
                            Val2 = Value.ToString().Substring(2, 2);
                            Val3 = Value.ToString().Substring(Value.ToString().Length - 2);
                            if (Convert.ToInt32(Val2) > 59)
                            {
                                Val2 = "00";
                                ChecFail = true;
                            }
                            if (Convert.ToInt32(Val3) > 59)
                            {
                                Val3 = "00";
                                ChecFail = true;
                            }

                            Value = Val1 + ":" + Val2 + ":" + Val3;
                        }
                        else if (Value.ToString().IndexOf(":") + 1 > 0)
                        {
                            ChecFail = true;
                        }
                        else
                        {
                            Val1 = Value.ToString().Substring(0, 1);
                            Val2 = (2).ToString().Substring(1);
                            Val3 = Value.ToString().Substring(Value.ToString().Length - 2);
                            if (Convert.ToInt32(Val1) > 23)
                            {
                                Val1 = "00";
                                ChecFail = true;
                            }
                            if (Convert.ToInt32(Val2) > 59)
                            {
                                Val2 = "00";
                                ChecFail = true;
                            }
                            if (Convert.ToInt32(Val3) > 59)
                            {
                                Val3 = "00";
                                ChecFail = true;
                            }

                            Value = Val1 + ":" + Val2 + ":" + Val3;
                        }
                        break;

                    case 8:
                        if (Value.ToString().IndexOf(":") != -1 && Value.ToString().Substring(2, 1) == ":" && Value.ToString().Substring(5, 1) == ":")
                        {
                            Val1 = Value.ToString().Substring(0, 2);
                            Val2 = Value.ToString().Substring(3, 2);
                            Val3 = Value.ToString().Substring(Value.ToString().Length - 2);
                            if (Convert.ToInt32(Val1) > 23)
                            {
                                Val1 = "00";
                                ChecFail = true;
                            }
                            if (Convert.ToInt32(Val2) > 59)
                            {
                                Val2 = "00";
                                ChecFail = true;
                            }
                            if (Convert.ToInt32(Val3) > 59)
                            {
                                Val3 = "00";
                                ChecFail = true;
                            }

                            Value = Val1 + ":" + Val2 + ":" + Val3;
                        }
                        else if (Value.ToString().IndexOf(":") + 1 > 0)
                        {
                            ChecFail = true;
                        }
                        break;

                    default:
                        ChecFail = true;
                        break;

                }

                if (ChecFail == true)
                {
                    Value = OldValue;
                }
                retVal = Value;
            }
            catch
            {
                Value = OldValue;
                retVal = Value;
            }
            return retVal;
        }


        #endregion
        #region Time and Date Functions

        /// <summary>
        /// Milliseconds since local midnight: 01:02:03.004 gives 3,723,004.
        /// </summary>
        public static long curr_time_in_mili()
        {           
            long MiliSec = DateTime.Now.Millisecond + DateTime.Now.Second * 1000 + DateTime.Now.Minute * 60000 + DateTime.Now.Hour * 60 * 60000;
            return MiliSec;
        }
        /// <summary>
        /// Current time as H:M:S:ms without padding, for example 9:5:3:42.
        /// </summary>
        public static string curr_time_mili_resolution()
        {            
            string StringToReturn = DateTime.Now.Hour + ":" + DateTime.Now.Minute + ":" + DateTime.Now.Second + ":" + DateTime.Now.Millisecond;
            return StringToReturn;
        }

        /// <summary>
        /// Turns a collect interval into seconds and hours, then into the requested form:
        /// milliseconds, seconds, hours, or the moment one interval after midnight, noon, now or
        /// selectTime. Fifteen_Minutes gives 900 seconds and 0.25 hours, and with InTime and
        /// Midnight it gives 00:15 today. For the numeric forms with ReturnValueAsDate set, the
        /// number is added to the current time as seconds, so InSecoconds returns now plus 900
        /// seconds. Unknown intervals count as one day.
        /// </summary>
        public static object ConvertCollectTimeResulotion(COLLECT_RESULOTION TimeIntervals, COLLECT_RESULOTION_TIME_FORMAT returnFormat, REFERENCE_TIME referenceTime , DateTime selectTime, bool ReturnValueAsDate = true)
        {

            int SecondsForResolution = 60;
            float HoursForResolution = 0;
            DateTime CurrntTime = DateTime.Now;
            object TimeToReturn = 0;

            switch (TimeIntervals)
            {
                case COLLECT_RESULOTION.One_Minute:
                    SecondsForResolution = SecondsForResolution * 1;
                    HoursForResolution = (float) (1.0 / 60.0);
                    break;
                case COLLECT_RESULOTION.Five_Minutes:
                    SecondsForResolution = SecondsForResolution * 5;
                    HoursForResolution = (float)(1.0 * 5.0 / 60.0);
                    break;
                case COLLECT_RESULOTION.Ten_Minutes:
                    SecondsForResolution = SecondsForResolution * 10;
                    HoursForResolution = (float)(1.0 * 10.0 / 60.0);
                    break;
                case COLLECT_RESULOTION.Fifteen_Minutes:
                    SecondsForResolution = SecondsForResolution * 15;
                    HoursForResolution = (float)(1.0 * 15.0 / 60.0);
                    break;
                case COLLECT_RESULOTION.Thirty_Minutes:
                    SecondsForResolution = SecondsForResolution * 30;
                    HoursForResolution = (float)(1.0 * 30.0 / 60.0);
                    break;
                case COLLECT_RESULOTION.One_Hour:
                    SecondsForResolution = SecondsForResolution * 60;
                    HoursForResolution = (float)(1.0 );
                    break;
                case COLLECT_RESULOTION.Two_Hours:
                    SecondsForResolution = SecondsForResolution * 120;
                    HoursForResolution = (float) (2.0);
                    break;
                case COLLECT_RESULOTION.Four_Hours: 
                    SecondsForResolution = SecondsForResolution * 240;
                    HoursForResolution = 4.0f;
                    break;
                case COLLECT_RESULOTION.Eight_Hours:
                    SecondsForResolution = SecondsForResolution * 480;
                    HoursForResolution = 8.0f;
                    break;
                case COLLECT_RESULOTION.Ten_Hours:
                    SecondsForResolution = SecondsForResolution * 600;
                    HoursForResolution = 10.0f;
                    break;
                case COLLECT_RESULOTION.Twelve_Hours:
                    SecondsForResolution = SecondsForResolution * 720;
                    HoursForResolution = 12.0f;
                    break;
                case COLLECT_RESULOTION.OnceADay:
                    SecondsForResolution = SecondsForResolution * 1440;
                    HoursForResolution = 24.0f;
                    break;
                default:
                    SecondsForResolution = SecondsForResolution * 1440;
                    HoursForResolution = 24;
                    break;
            }




            switch(returnFormat)
            {
                case COLLECT_RESULOTION_TIME_FORMAT.InMiliSecoconds:
                    TimeToReturn = SecondsForResolution * 1000;
                    break;
                case COLLECT_RESULOTION_TIME_FORMAT.InSecoconds:
                    TimeToReturn = SecondsForResolution;
                   break;
                case COLLECT_RESULOTION_TIME_FORMAT.InHour:
                    TimeToReturn = HoursForResolution;
                    break;
                case COLLECT_RESULOTION_TIME_FORMAT.InTime:
                    switch(referenceTime)
                    {
                        // An unset selectTime, equal to the default DateTime, gives null.
                        case REFERENCE_TIME.Customize:
                            TimeToReturn = null;
                            if(selectTime != new DateTime())
                            {
                                TimeToReturn = selectTime.AddSeconds(SecondsForResolution);
                            }
                            break;
                        case REFERENCE_TIME.Midnight:
                            DateTime datenow = DateTime.Now;
                            DateTime midnightdate = new DateTime(datenow.Year, datenow.Month, datenow.Day, 0, 0, 0);
                            TimeToReturn = midnightdate.AddSeconds(SecondsForResolution);
                            break;
                        case REFERENCE_TIME.Noon:
                            DateTime datenow2 = DateTime.Now;
                            DateTime noondate = new DateTime(datenow2.Year, datenow2.Month, datenow2.Day, 12, 00 , 00);
                            TimeToReturn = noondate.AddSeconds(SecondsForResolution);
                            break;
                        case REFERENCE_TIME.Now:
                            DateTime datenow3 = DateTime.Now;
                            TimeToReturn = datenow3.AddSeconds(SecondsForResolution);
                            break;
                    }
                    break;
            }

            if(returnFormat != COLLECT_RESULOTION_TIME_FORMAT.InTime && ReturnValueAsDate)
            {
                DateTime dt = DateTime.Now;
                TimeToReturn = dt.AddSeconds(Convert.ToDouble(TimeToReturn));
            }

            return TimeToReturn;
        }

        /// <summary>
        /// Unpacks a 16-bit date with the day in bits 0-4, the month in bits 5-8 and the years
        /// since 2000 in bits 9-15, so 12399 gives 15 March 2024. An invalid day or month makes the
        /// DateTime constructor throw to the caller. Convert_Date_To_Unsign packs this layout.
        /// </summary>
        public static DateTime FromIntToDate(ref short Num)
        {
            int Days_Mask = 0;
            int Month_Mask = 0;
            int Year_Mask = 0;
            Days_Mask = Num & 0x1F;
            Month_Mask = (Num >> 5) & 0xF;
            Year_Mask = (Num >> 9) & 0x7F;
            Year_Mask = Year_Mask + 2000;
            DateTime TempTime = new DateTime(Year_Mask, Month_Mask, Days_Mask);
            return TempTime;
        }
        /// <summary>
        /// Same bit layout with the year counted from 1980 (the field minus 20, plus 2000), so
        /// 22639 gives 15 March 2024. A month outside 1 to 12 or a zero day is logged and gives 1
        /// January 1900 converted to UTC; a day past the end of the month still throws.
        /// </summary>
        public static DateTime FromIntToDate_DosFormat(ref short Num)
        {
            Int16 Days_Mask = 0;
            int Month_Mask = 0;
            int Year_Mask = 0;
            Days_Mask = (Int16)(Num & 0x1F);
            Month_Mask = ((Num >> 5) & 0xF);
            Year_Mask = ((Num >> 9) & 0x7F);
            Year_Mask = Year_Mask - 20;
            Year_Mask = Year_Mask + 2000;

            if( ((Month_Mask <= 12) && (Month_Mask != 0)) && (Days_Mask != 0))
            {
                DateTime TempTime = new DateTime(Year_Mask, Month_Mask, Days_Mask);
                return Convert.ToDateTime(TempTime.ToShortDateString());
            }
            else
            {
                WriteErrorToFile("Utilities", "FromIntToDate_DosFormat", string.Format("Error in converting int date to dos format. The int date value is: {0}. Day: {1}, Month: {2}, Year: {3}.", Num.ToString(), Days_Mask, Month_Mask, Year_Mask ));
                Days_Mask = 1;
                Month_Mask = 1;
                Year_Mask = 1900;
                DateTime TempTime = new DateTime(Year_Mask, Month_Mask, Days_Mask);
                return TempTime.ToUniversalTime();
            }

        }
        /// <summary>
        /// Splits a ushort as year × 512 + month × 32 + day and parses the text day/month/year with
        /// the current culture, so 12399 gives the text 15/3/24. The resulting date depends on the
        /// culture's field order and its two-digit year rule.
        /// </summary>
        public static DateTime Convert_UShort_To_Date(ref ushort Sign_Data)
        {
            int Year;
            Object Month = null;
            byte day = 0;
            Year = (int)(Sign_Data / 512.0);
            Month = (Sign_Data - 512 * Year) / 32;
            day = (byte)(Sign_Data % 32);
            return DateTime.Parse(day + "/" + Month.ToString() + "/" + Year.ToString());
        }

        /// <summary>
        /// Packs a date as (year − 2000) × 512 + month × 32 + day, so 15 March 2024 gives 12399,
        /// the layout FromIntToDate reads.
        /// </summary>
        public static Int16 Convert_Date_To_Unsign(ref DateTime Sign_Data)
        {
            int Year = 0;
            int Month = 0;
            int day = 0;
            int Num = 0;
            Year = (Sign_Data.Year - 2000) * 512;
            Num = Sign_Data.Month;
            Month = Num * 32;
            day = Sign_Data.Day;
            Month = Num * 32;
            day = Sign_Data.Day;
            return (Int16)(Year + Month + day);
        }
        /// <summary>
        /// Packs a date as (year − 1980) shifted left 9, month shifted left 5, plus day, so 15
        /// March 2024 gives 22639, the layout FromIntToDate_DosFormat reads. From 2044 on the sum
        /// exceeds the Int16 range.
        /// </summary>
        public static Int16 Convert_Date_To_DOS(ref DateTime Sign_Data)
        {
            int Year = 0;
            int Month = 0;
            int day = 0;
            Year = (Convert.ToInt32(Sign_Data.Year - 2000) + 20) << 9;
            Month = Sign_Data.Month << 5;
            day = Sign_Data.Day;
            return (Int16)(Year + Month + day);
        }
        /// <summary>
        /// Reads a byte as two's complement: 200 gives -56 and 127 stays 127.
        /// </summary>
        public static Int16 UnSign_to_Sign_Byte(ref byte Sign)
        {
            int Num = 0;
            if (Sign == 0)
                return 0;
            Num = 256;
            if (Sign >= 128)
                return (Int16)((int)Sign - Num);
            else
                return Sign;
        }
        /// <summary>
        /// Reverses UnSign_to_Sign_Byte: -56 gives 200, and non-negative values pass through
        /// unchanged.
        /// </summary>
        public static int Sign_to_Unsign_Byte(ref Int16 Sign)
        {
            Int16 Num = 0;
            int TotalValue = 256;
            if (Sign < 0)
            {
                Num = Math.Abs(Sign);
                return (TotalValue - Num);
            }
            else
            {
                return Sign;
            }
        }
        /// <summary>
        /// Sixteen-bit version: -1 gives 65535 and -32767 gives 32769.
        /// </summary>
        public static int Sign_to_Unsign_Int(ref Int16 Sign)
        {
            Int16 Num = 0;
            int TotalValue = 65536; // 256 * 256

            if (Sign < 0)
            {
                Num = Math.Abs(Sign);
                return (TotalValue - Num);
            }
            else
            {
                return Sign;
            }

        }
        #endregion
        #region ConvertFunctions
        /// <summary>
        /// Parses pairs of hex digits, so '0AFF' gives the bytes 0A and FF. A trailing odd digit is
        /// ignored, and an empty or one-character string gives a single zero byte, because the
        /// array starts with one element.
        /// </summary>
        public static byte[] HexToBytes(string hex_str)
        {
            byte[] ByteArray = new byte[1];
            int index = 0;

            for (int i = 0; i <= hex_str.Length - 2; i += 2)
            {
                Array.Resize(ref ByteArray, index + 1);
                ByteArray[index] = byte.Parse(hex_str[i].ToString() + hex_str[i + 1], NumberStyles.HexNumber);
                index += 1;
            }
            return ByteArray;
        }

        /// <summary>
        /// Two uppercase hex digits per byte, so the bytes 0A and FF give '0AFF'.
        /// </summary>
        public static string BytesToHex(byte[] bytes_array)
        {
            string StringToReturn = "";
            string TempString = null;
            for (int i = 0; i < (bytes_array.Length); i++)
            {
                TempString = Convert.ToString(bytes_array[i], 16).ToUpper();
                if (TempString.Length == 1)
                    TempString = "0" + TempString;
                StringToReturn += TempString;
            }

            return StringToReturn;
        }

        /// <summary>
        /// Reads bytes as characters through Strings.Chr until the first zero byte, then trims
        /// surrounding white space.
        /// </summary>
        public static string CharsArrayToString(byte[] arr)
        {
            string res = "";
            int i = 0;

            for (i = 0; i < arr.Length; i++)
            {
                if (arr[i] == 0)
                    break;

                res += Strings.Chr(arr[i]);
            }

            return res.Trim();
        }
        #endregion
        #region Folder and Files Functions


        
        /// <summary>
        /// Moves files matching the wildcard from srcDirectory into destDirectory, overwriting
        /// files of the same name. destDirectory is joined directly to the file name, so it must
        /// end with a path separator. A failure on one file is logged and the remaining files are
        /// still moved.
        /// </summary>
        public static void MoveFiles(string srcDirectory, string destDirectory, string fileType, SearchOption searchType)
        {
            try
            {
                foreach (string FileFullPath in FileSystem.GetFiles(srcDirectory, searchType, fileType))
                {
                    FileInfo MyFile = new FileInfo(FileFullPath);
                    try
                    {
                        FileSystem.MoveFile(FileFullPath, destDirectory + MyFile.Name, true);
                    }
                    catch (Exception ex)
                    {
                        WriteErrorToFile("Functions", "MoveFiles", 0, 0, ex.ToString());
                    }
                }
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Functions", "MoveFiles", 0, 0, ex.ToString());
            }
        }
        /// <summary>
        /// Copies matching files without overwriting; destDirectory must end with a separator. The
        /// whole loop shares one try block, so the first failing copy, such as one onto an existing
        /// file, stops the remaining copies.
        /// </summary>
        public static void CopyFiles(string srcDirectory, string destDirectory, string fileType, SearchOption searchType)
        {           
            try
            {
                foreach (string FileFullPath in FileSystem.GetFiles(srcDirectory, searchType, fileType))
                {
                    FileInfo MyFile = new FileInfo(FileFullPath);
                    FileSystem.CopyFile(FileFullPath, destDirectory + MyFile.Name);
                }
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Functions", "CopyFiles", 0, 0, ex.ToString());
            }
        }
        /// <summary>
        /// Deletes each matching file; the first failure is logged and stops the loop.
        /// </summary>
        public static void DeleteFiles(string srcDirectory,  string fileType, SearchOption searchType)
        {
            try
            {
                foreach (string FileFullPath in FileSystem.GetFiles(srcDirectory, searchType, fileType))
                {
                    FileInfo MyFile = new FileInfo(FileFullPath);
                    FileSystem.DeleteFile(FileFullPath);
                }
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Functions", "DeleteFiles", 0, 0, ex.ToString());
            }
        }
        /// <summary>
        /// Removes one trailing backslash, then creates the directory when it does not exist;
        /// errors are logged.
        /// </summary>
        public static void CreateDirectory(string DirectoryName)
        {
            try
            {
                if (DirectoryName.LastIndexOf('\\') == DirectoryName.Length - 1)
                {
                    DirectoryName = DirectoryName.Substring(0, DirectoryName.Length - 1);
                }

                if (!FileSystem.DirectoryExists(DirectoryName))
                {
                    FileSystem.CreateDirectory(DirectoryName);
                }
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Functions", "CreateDirectory", 0, 0, ex.ToString());
            }
        }

        /// <summary>
        /// Climbs NumberOfLevelsUp parent folders and stops at the drive root when fewer levels
        /// exist, so C:\a\b taken up five levels gives C:\.
        /// </summary>
        private DirectoryInfo GetUpFolder(string StartupFolder, int NumberOfLevelsUp)
        {
            DirectoryInfo RetVal = new DirectoryInfo(StartupFolder);
            bool ArrivedToDriveLevel = true;
            for (int i = 0; i < NumberOfLevelsUp; i++)
            {
                if (RetVal.Parent != null)
                {
                    RetVal = RetVal.Parent;
                }
            }
            return RetVal;
        }
        #endregion
        
        /// <summary>
        /// One shared Random, so calls in quick succession do not start from the same seed.
        /// </summary>
        private static readonly Random m_objRandomer = new Random();

        /// <summary>
        /// Maximum is exclusive, so (1, 6) gives a value from 1 to 5.
        /// </summary>
        public static int GenerateRandomNumber(int Minimum, int Maximum)
        {
            return m_objRandomer.Next(Minimum, Maximum);
        }
        
        /// <summary>
        /// Start offsets of major, minor and revision inside a version table name, indexed by
        /// VersionPart.
        /// </summary>
        private static readonly byte[] VersionPartIndex = new byte[] {0, 2, 4};
        
        /// <summary>
        /// Creates a memoryTables document with num_of_tables + 1 table elements numbered 0 to
        /// num_of_tables, each holding Vers, Length and Data set to 0, and saves it over file_path.
        /// The table-number overloads of WriteValueToDataTag and ReadDataTagValue later find Data
        /// as the third child.
        /// </summary>
        public static void CreatXmlTablesFile(string file_path, int num_of_tables)
        {
            XmlDocument xDoc = new XmlDocument();
            XmlElement[] root = new XmlElement[3];
            XmlText[] docText = new XmlText[3];
            XmlElement mem_tables_root = null;

            xDoc.LoadXml("<?xml version='1.0' ?>" + "<memoryTables></memoryTables>");

            for (int i = 0; i <= num_of_tables; i++)
            {
                mem_tables_root = xDoc.CreateElement("table");
                mem_tables_root.SetAttribute("tableNum", i.ToString());
                xDoc.DocumentElement.AppendChild(mem_tables_root);

                root[0] = xDoc.CreateElement("Vers");
                root[1] = xDoc.CreateElement("Length");
                root[2] = xDoc.CreateElement("Data");

                docText[0] = xDoc.CreateTextNode("0");
                docText[1] = xDoc.CreateTextNode("0");
                docText[2] = xDoc.CreateTextNode("0");

                mem_tables_root.AppendChild(root[0]);
                mem_tables_root.LastChild.AppendChild(docText[0]);
       
                mem_tables_root.AppendChild(root[1]);
                mem_tables_root.LastChild.AppendChild(docText[1]);

                mem_tables_root.AppendChild(root[2]);
                mem_tables_root.LastChild.AppendChild(docText[2]);                
            }

            xDoc.Save(file_path);
        }
        
        /// <summary>
        /// Writes a new Site_Settings root with the farm name escaped for XML and the save date as
        /// MM_dd_yy, replacing any existing file; on an error it logs and returns false.
        /// </summary>
        public static bool CreateControllerSettingXMLFile(string file_path, string farm_name)
        {
            try
            {
                System.Xml.XmlDocument xDoc = new System.Xml.XmlDocument();
                xDoc.LoadXml("<?xml version='1.0' ?>" + "<Site_Settings Farm_Name='" + System.Security.SecurityElement.Escape(farm_name) + "' SaveDate='" + DateTime.Now.ToString("MM_dd_yy") + "'></Site_Settings>");
                xDoc.Save(file_path);
                return true;
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Functions", "CreateControllerSettingXMLFile", 0, 0, ex.ToString());
                return false;
            }
        }

        /// <summary>
        /// Returns the Controller element whose House attribute equals House_number through
        /// house_setting_data. The result is true once the file loads, even when no element matches
        /// and house_setting_data is null. A missing file or an exception puts an error text into
        /// house_setting_data and returns false.
        /// </summary>
        public static bool LoadHouseSettingFromFile(string setting_file, int House_number, ref object house_setting_data)
        {
            try
            {
                System.Xml.XmlDocument xDoc = new System.Xml.XmlDocument();
                string xpath = null;

                if (!FileSystem.FileExists(setting_file))
                {
                    house_setting_data = "File Not Found";
                    WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, house_setting_data + "\t" + setting_file);
                    return false;
                }
                xDoc.Load(setting_file);
                xpath = "//Controller[@House='" + House_number + "']";
                house_setting_data = xDoc.SelectSingleNode(xpath);
                return true;
            }
            catch (Exception ex)
            {
                house_setting_data = ex.ToString();
                WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, ex.ToString());
                return false;
            }
        }
        /// <summary>
        /// These overloads supply local error_type, src and target variables that the caller never
        /// sees.
        /// </summary>
        public static bool LoadHouseSettingFromFile(string setting_file, int House_number, ref object house_setting_data, object controller_info, ref DOWNLOAD_UPLOAD_SETTING_MESSAGES error_type, ref string src)
        {
            string target = "";
            return LoadHouseSettingFromFile(setting_file, House_number, ref house_setting_data, controller_info, ref error_type, ref src, ref target);
        }
        public static bool LoadHouseSettingFromFile(string setting_file, int House_number, ref object house_setting_data, object controller_info, ref DOWNLOAD_UPLOAD_SETTING_MESSAGES error_type)
        {
            string src = "";
            string target = "";
            return LoadHouseSettingFromFile(setting_file, House_number, ref house_setting_data, controller_info, ref error_type, ref src, ref target);
        }
        public static bool LoadHouseSettingFromFile(string setting_file, int House_number, ref object house_setting_data, object controller_info)
        {
            DOWNLOAD_UPLOAD_SETTING_MESSAGES error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.None;
            string src = "";
            string target = "";
            return LoadHouseSettingFromFile(setting_file, House_number, ref house_setting_data, controller_info, ref error_type, ref src, ref target);
        }
        /// <summary>
        /// Finds the house's Controller element and checks its attributes against controller_info,
        /// whose runtime type must be ControllerInfo. Returns true only when the element exists and
        /// the type, major and minor all match; otherwise error_type explains why, and for
        /// mismatches so do src and target. A missing element returns false with error_type
        /// unchanged.
        /// </summary>
        public static bool LoadHouseSettingFromFile(string setting_file, int House_number, ref object house_setting_data, object controller_info, ref DOWNLOAD_UPLOAD_SETTING_MESSAGES error_type, ref string src, ref string target)
        {
            try
            {
                XmlDocument xDoc = new XmlDocument();
                XmlNodeList controller_attributes = null;
                string xpath = null;

                if (!FileSystem.FileExists(setting_file))
                {
                    error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.File_Not_Found;
                    WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, error_type.ToString() + "\t" + setting_file);
                    return false;
                }
                xDoc.Load(setting_file);
                xpath = "//Controller[@House='" + House_number + "']";
                
                house_setting_data = xDoc.SelectSingleNode(xpath);
                if (house_setting_data != null)
                {
                    xpath = "@*";
                    // @* selects every attribute of the Controller element in document order,
                    // which is what makes the SettingAttribute positions valid.
                    controller_attributes = ((XmlElement)(house_setting_data)).SelectNodes(xpath);
                    error_type = CheckSettingSelectedControllerInfo((ControllerInfo)(controller_info), controller_attributes, ref src, ref target);
                    if (error_type != DOWNLOAD_UPLOAD_SETTING_MESSAGES.None)
                    {
                        return false;
                    }
                    return true;
                }
                return false;
            }
            catch (Exception ex)
            {                
                error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.General_Error;
                WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, ex.ToString());
                return false;
            }
        }
        private static DOWNLOAD_UPLOAD_SETTING_MESSAGES CheckSettingSelectedControllerInfo(ControllerInfo target_controller_info, XmlNodeList setting_controller_info, ref string src)
        {
            string target = "";
            return CheckSettingSelectedControllerInfo(target_controller_info, setting_controller_info, ref src, ref target);
        }
        private static DOWNLOAD_UPLOAD_SETTING_MESSAGES CheckSettingSelectedControllerInfo(ControllerInfo target_controller_info, XmlNodeList setting_controller_info)
        {
            string src = "";
            string target = "";
            return CheckSettingSelectedControllerInfo(target_controller_info, setting_controller_info, ref src, ref target);
        }
        /// <summary>
        /// Compares the Type attribute, then Major_Version and Minor_Version, by their positions in
        /// the attribute list as set by AddControllerToSettingFile; the revision is not compared. A
        /// file saved from version 2.3 checked against a 2.4 controller gives src 2.3, target 2.4
        /// and Controller_Ver_Mismatch.
        /// </summary>
        private static DOWNLOAD_UPLOAD_SETTING_MESSAGES CheckSettingSelectedControllerInfo(ControllerInfo target_controller_info, XmlNodeList setting_controller_info, ref string src, ref string target)
        {
            try
            {
                if (setting_controller_info[(int)SettingAttribute.Type].InnerText == target_controller_info.ControllerType.ToString())
                {
                    if (setting_controller_info[(int)SettingAttribute.Major_Version].InnerText == target_controller_info.ControllerVersionMajor.ToString() && setting_controller_info[(int)SettingAttribute.Minor_Version].InnerText == target_controller_info.ControllerVersionMinor.ToString())
                    {
                        return DOWNLOAD_UPLOAD_SETTING_MESSAGES.None;
                    }
                    else
                    {
                        src = setting_controller_info[(int)SettingAttribute.Major_Version].InnerText + "." + setting_controller_info[(int)SettingAttribute.Minor_Version].InnerText;
                        target = (target_controller_info.ControllerVersionMajor + ".") + target_controller_info.ControllerVersionMinor;
                        return DOWNLOAD_UPLOAD_SETTING_MESSAGES.Controller_Ver_Mismatch;
                    }
                }
                else
                {                   
                    src = setting_controller_info[(int)SettingAttribute.Type].InnerText;
                    target = target_controller_info.ControllerType.ToString();                    
                    return DOWNLOAD_UPLOAD_SETTING_MESSAGES.Controller_Type_Mismatch;
                }
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, ex.ToString());
                return DOWNLOAD_UPLOAD_SETTING_MESSAGES.General_Error;
            }
        }

        /// <summary>
        /// Writes or replaces the Controller element for this controller. Its ID joins type, house,
        /// major, minor and revision with '_', for example PLATINUM_PRO_3_2_10_5, and an element
        /// with the same ID is removed before the new one is appended at the end. The removed
        /// element's Table children go with it, so tables must be written after this call.
        /// </summary>
        public static bool AddControllerToSettingFile(string file_path, ControllerInfo controller_info)
        {
            XmlDocument xDoc = new XmlDocument();
            XmlElement Controller_root = null;
            string Controller_ID = "";
            string xpath = null;

            try
            {
                Controller_ID += controller_info.ControllerType.ToString() + "_";
                Controller_ID += controller_info.ControllerID + "_";
                Controller_ID += controller_info.ControllerVersionMajor + "_";
                Controller_ID += controller_info.ControllerVersionMinor + "_";
                Controller_ID += controller_info.ControllerVersionRevision.ToString();
                xpath = "//Controller[@ID='" + Controller_ID + "']";

                xDoc.Load((file_path));
                Controller_root = (XmlElement)(object)xDoc.SelectSingleNode(xpath);
                if (Controller_root != null)
                {
                    xDoc.DocumentElement.RemoveChild(Controller_root);
                }
                Controller_root = xDoc.CreateElement("Controller");

                Controller_root.SetAttribute("ID", Controller_ID);
                Controller_root.SetAttribute("Type", controller_info.ControllerType.ToString());
                Controller_root.SetAttribute("House", controller_info.ControllerID.ToString());
                Controller_root.SetAttribute("Major_Version", controller_info.ControllerVersionMajor.ToString());
                Controller_root.SetAttribute("Minor_Version", controller_info.ControllerVersionMinor.ToString());
                Controller_root.SetAttribute("Revision_Version", controller_info.ControllerVersionRevision.ToString());
                xDoc.DocumentElement.AppendChild(Controller_root);

                xDoc.Save(file_path);
                return true;
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Functions", "AddControllerToSettingFile", (byte)controller_info.ControllerID, 0, ex.ToString());
                return false;
            }
        }
        /// <summary>
        /// Adds the House attribute of every Controller element to controllers_list, read as the
        /// third attribute in the order AddControllerToSettingFile writes; existing list items are
        /// kept, and errors reach the caller.
        /// </summary>
        public static void GetControllersListFromXMLSettingFile(string file_path, ref List<int> controllers_list)
        {
            XmlDocument xDoc = new XmlDocument();
            XmlNodeList ControllersList = default(XmlNodeList);
            String Controller_key = "";
            string xpath = "//Controller";

            xDoc.Load(file_path);
            ControllersList = xDoc.SelectNodes(xpath);
            foreach (XmlNode node in ControllersList)
            {
                controllers_list.Add(Convert.ToInt32(node.Attributes[2].Value));
            }
        }

        /// <summary>
        /// Appends a Table element with name and command attributes and Table_Version, Table_Length
        /// and Table_Data children under the Controller whose ID matches controller_info, then
        /// saves. An existing table with the same command is not replaced, and ReadDataTagValue
        /// called with a setting element returns the first such table. A missing Controller element
        /// makes the append throw, which is logged and returns false.
        /// </summary>
        public static bool WriteValueToDataTag(string table_name, byte TableCommandID, TableVersion table_version, ushort TotalTableDataSize, string data_value, string file_path, ControllerInfo controller_info)
        {
            System.Xml.XmlDocument xDoc = new System.Xml.XmlDocument();
            string Controller_key = "";
            try
            {
                Controller_key += controller_info.ControllerType.ToString() + "_";
                Controller_key += controller_info.ControllerID + "_";
                Controller_key += controller_info.ControllerVersionMajor + "_";
                Controller_key += controller_info.ControllerVersionMinor + "_";
                Controller_key += controller_info.ControllerVersionRevision.ToString();

                xDoc.Load(file_path);
                System.Xml.XmlNodeList nodeList;
                nodeList = xDoc.SelectNodes("//Controller");
                System.Xml.XmlElement House_tables_root = null;
                System.Xml.XmlElement New_table_root = null;
                System.Xml.XmlElement[] root = new System.Xml.XmlElement[3];
                System.Xml.XmlText[] docText = new System.Xml.XmlText[3];
                string xPath = "//Controller[@ID='" + Controller_key + "']";
                House_tables_root = (System.Xml.XmlElement)(object)xDoc.SelectSingleNode(xPath);
                New_table_root = xDoc.CreateElement("Table");
                New_table_root.SetAttribute("table_name", table_name);
                New_table_root.SetAttribute("table_cmd", TableCommandID.ToString());
                House_tables_root.AppendChild(New_table_root);

                root[0] = xDoc.CreateElement("Table_Version");
                root[1] = xDoc.CreateElement("Table_Length");
                root[2] = xDoc.CreateElement("Table_Data");

                docText[0] = xDoc.CreateTextNode(Convert.ToInt16(table_version).ToString());
                docText[1] = xDoc.CreateTextNode(TotalTableDataSize.ToString());
                docText[2] = xDoc.CreateTextNode(data_value);

                New_table_root.AppendChild(root[0]);
                New_table_root.LastChild.AppendChild(docText[0]);
      
                New_table_root.AppendChild(root[1]);
                New_table_root.LastChild.AppendChild(docText[1]);

                New_table_root.AppendChild(root[2]);
                New_table_root.LastChild.AppendChild(docText[2]);

                xDoc.Save(file_path);
                return true;
            }
            catch (Exception ex)
            {
                WriteErrorToFile("Functions", "WriteValueToDataTag", (byte)controller_info.ControllerID, (int) TableCommandID, ex.ToString());
                return false;
            }
        }
        
        /// <summary>
        /// Loads a memoryTables file, deletes it, and writes it back with the Data child of the
        /// table numbered table_number set to data_value. With the layout from CreatXmlTablesFile,
        /// Data is the table's third child. When no table matches, the document is written back
        /// with no value changed.
        /// </summary>
        public static void WriteValueToDataTag(byte table_number, string data_value, string file_path)
        {
            Encoding TextFileEncoding = Encoding.Default;
            int NumOfSections = 0;
            
            XmlDocument xmldoc = new XmlDocument();
            xmldoc.Load(file_path);

            System.Xml.XPath.XPathNavigator nav = xmldoc.CreateNavigator();

            File.Delete(file_path);
            XmlTextWriter textWritter = new XmlTextWriter(file_path, TextFileEncoding);
            textWritter.Formatting = Formatting.Indented;
            textWritter.WriteStartDocument();

            nav.MoveToChild(System.Xml.XPath.XPathNodeType.Element);
            System.Xml.XPath.XPathNodeIterator listOfTables = nav.SelectChildren(System.Xml.XPath.XPathNodeType.Element);
            
            while (listOfTables.MoveNext())
            {
                string cur_tabNo = listOfTables.Current.GetAttribute("tableNum", listOfTables.Current.NamespaceURI);
                if (string.Compare(cur_tabNo, table_number.ToString(), true) == 0)
                {
                    listOfTables.Current.MoveToFirstChild();
                    while (string.Compare(listOfTables.Current.Name, "Data", true) != 0 && NumOfSections < 11)
                    {
                        listOfTables.Current.MoveToNext();
                        NumOfSections = NumOfSections + 1;
                    }
                    // NumOfSections counts the steps taken to reach Data; ten or more steps mean
                    // Data was not found among the first children, and nothing is set.
                    if (NumOfSections < 10)
                    {
                        listOfTables.Current.SetValue(data_value);
                    }
                    else
                    {
                        //Not found...Means current History memeory has changed
                    }
                    listOfTables.Current.MoveToParent();
                    break;
                }
            }

            // The navigator returns to the document root so that WriteSubtree writes the whole
            // document, not only the current table.
            listOfTables.Current.MoveToRoot();
            listOfTables.Current.WriteSubtree(textWritter);
            textWritter.Close();
        }
        
        /// <summary>
        /// Returns the Data text of the table numbered table_number in a memoryTables file, or an
        /// empty string when the table or its Data child is not found.
        /// </summary>
        public static string ReadDataTagValue(short table_number, string file_path)
        {
            string Guesses = "";            
            int NumOfSections = 0;
            Encoding TextFileEncoding = Encoding.Default;

            XmlDocument xmldoc = new XmlDocument();
            xmldoc.Load(file_path);

            System.Xml.XPath.XPathNavigator nav = xmldoc.CreateNavigator();
            nav.MoveToFirstChild();
            System.Xml.XPath.XPathNodeIterator listOfTables = nav.SelectChildren(System.Xml.XPath.XPathNodeType.Element);

            while (listOfTables.MoveNext())
            {
                string cur_tabNo = listOfTables.Current.GetAttribute("tableNum", listOfTables.Current.NamespaceURI);
                if (string.Compare(cur_tabNo, table_number.ToString(), true) == 0)
                {
                    listOfTables.Current.MoveToFirstChild();
                    while (string.Compare(listOfTables.Current.Name, "Data", true) != 0 && NumOfSections < 11)
                    {
                        listOfTables.Current.MoveToNext();
                        NumOfSections = NumOfSections + 1;
                    }
                    if (NumOfSections < 10)
                    {
                        Guesses = listOfTables.Current.Value;
                    }
                    else
                    {
                        //Not found...Means current History memeory has changed
                    }
                    break;
                }

            }
            return Guesses;
        }

        /// <summary>
        /// Joins the controller_info parts with '_' into the Controller ID, then selects the Table
        /// with the given command, Table_Version text and Table_Length text. Returns the text of
        /// its last child, which is Table_Data in the order WriteValueToDataTag writes, or 'ERROR:
        /// Incorrect Data' when no table matches.
        /// </summary>
        public static string ReadDataTagValue(short table_cmd, TableVersion table_version, int TotalTableDataSize, string[] controller_info, string file_path, int controller_setting_to_load)
        {
            string retVal = "ERROR: Incorrect Data";
            XmlDocument xmldoc = new XmlDocument();
            string Controller_key = "";
            string xPath;
            XmlElement myTablesNode = default(XmlElement);

            for (short index = 0; index < controller_info.Length; index++)
            {
                if (!string.IsNullOrEmpty(Controller_key))
                {
                    Controller_key += "_";
                }
                Controller_key += controller_info[index];
            }

            xmldoc.Load(file_path);


            xPath = "//Controller[@ID='" + Controller_key + "']/Table[@table_cmd='" + table_cmd + "' and Table_Version='" + (int)table_version + "' and Table_Length ='" + TotalTableDataSize + "']";
            myTablesNode = (XmlElement)(object)xmldoc.SelectSingleNode(xPath);

            if (myTablesNode != null)
            {
                retVal = myTablesNode.LastChild.InnerText;
            }
            return retVal;
        }
        /// <summary>
        /// These overloads supply local error variables, so the caller sees only the returned text.
        /// </summary>
        public static string ReadDataTagValue(short table_cmd, TableVersion table_version, int TotalTableDataSize, object controller_setting)
        {
            DOWNLOAD_UPLOAD_SETTING_MESSAGES error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.None;
            string src = "";
            return ReadDataTagValue(table_cmd, table_version, TotalTableDataSize, controller_setting, ref error_type, ref src);
        }
        public static string ReadDataTagValue(short table_cmd, TableVersion table_version, int TotalTableDataSize, object controller_setting, ref DOWNLOAD_UPLOAD_SETTING_MESSAGES error_type)
        {
            string src = "";
            return ReadDataTagValue(table_cmd, table_version, TotalTableDataSize, controller_setting, ref error_type, ref src);
        }
        /// <summary>
        /// Reads Table_Data from the first Table child, with the given command, of
        /// controller_setting, an XmlElement such as the one LoadHouseSettingFromFile returns. A
        /// different Table_Version sets Table_Ver_Mismatch and puts the stored version in src; a
        /// missing table sets Table_Not_Found. In both cases the result is an empty string.
        /// </summary>
        public static string ReadDataTagValue(short table_cmd, TableVersion table_version, int TotalTableDataSize, object controller_setting, ref DOWNLOAD_UPLOAD_SETTING_MESSAGES error_type, ref string src)
        {
            string retVal = "";
            XmlElement myControllerNode = null;
            string xPath = null;

            try
            {
                myControllerNode = ((XmlElement)(controller_setting));
                xPath = "Table[@table_cmd='" + table_cmd + "']";
                XmlElement myTablesNode = (XmlElement)myControllerNode.SelectSingleNode(xPath);
                XmlNodeList tables = ((XmlElement)(controller_setting)).SelectNodes(xPath);
                if (myTablesNode != null)
                {
                    if (myTablesNode.GetElementsByTagName("Table_Version").Item(0).InnerText == ((int)table_version).ToString())
                    {
                        retVal = myTablesNode.GetElementsByTagName("Table_Data").Item(0).InnerText;
                    }
                    else
                    {
                        src = myTablesNode.GetElementsByTagName("Table_Version").Item(0).InnerText;
                        error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.Table_Ver_Mismatch;
                    }
                }
                else
                {
                    error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.Table_Not_Found;
                }
                return retVal;
            }
            catch (Exception ex)
            {
                error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.General_Error;
                WriteErrorToFile("Functions", "ReadDataTagValue", 0, 0, ex.ToString());
                return "";
            }
        }

        /// <summary>
        /// Serializes obj with an XmlSerializer for ObjType into file_name plus '.xml', overwriting
        /// any file; errors are logged. DeserializeXMLFileToObject opens its file_name exactly as
        /// given, so a matching read passes the name with the extension.
        /// </summary>
        public static void SerializeObjectToXMLFile(Type ObjType, object obj, string file_name)
        {
        try
        {

            XmlSerializer TheConfiguration = new XmlSerializer(ObjType);

            StreamWriter TheWriter = new StreamWriter(file_name + ".xml");
            TheConfiguration.Serialize(TheWriter, obj);
            TheWriter.Close();
        }
        catch (Exception ex)
        {
            WriteErrorToFile("clsXml", "SerializeObjectToXMLFile", 0, 0, "In Saving " + file_name + " in " + ex.ToString());
        }
    }

    /// <summary>
    /// Replaces obj with the deserialized object and returns true. On failure it logs the inner
    /// exception's message when there is one, otherwise the exception's own, returns false and
    /// leaves obj as it was.
    /// </summary>
    public static bool DeserializeXMLFileToObject(Type ObjType, ref object obj, string file_name)
    {
        try
        {
            XmlSerializer reader = new XmlSerializer(ObjType);

            using (FileStream file = new FileStream(file_name, FileMode.Open, FileAccess.Read))
            {
                obj = reader.Deserialize(file);
            }
            return true;
        }
        catch (Exception ex)
        {
            WriteErrorToFile("clsXml", "DeserializeXMLFileToObject", 0, 0, "In Reading " + file_name + " in " + (ex.InnerException ?? ex).Message);
            return false;
        }
    }



        #region Controller Cursor Functions

        private const uint IDC_APPSTARTING = 32650;
        private const uint IDC_ARROW = 32512;
        private const uint IDC_HAND = 32649;
        private const uint IDC_CROSS = 32515;
        private const uint IDC_HELP = 32651;
        private const uint IDC_IBEAM = 32513;
        private const uint IDC_NO = 32648;
        private const uint IDC_SIZEALL = 32646;
        private const uint IDC_SIZENESW = 32643;
        private const uint IDC_SIZENS = 32645;
        private const uint IDC_SIZENWSE = 32642;
        private const uint IDC_SIZEWE = 32644;
        private const uint IDC_UP = 32516;
        private const uint IDC_WAIT = 32514;

        /// <summary>
        /// user32 imports for replacing a system cursor and for loading a cursor from a file;
        /// LoadCursorFromFile returns IntPtr.Zero when the file cannot be loaded.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SetSystemCursor", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern bool SetSystemCursor(IntPtr hCursor, int id);

        [DllImport("user32.dll", EntryPoint = "LoadCursorFromFileA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern IntPtr LoadCursorFromFile(string lpFileName);

        /// <summary>
        /// Loads busyCursor.cur from the Cursors subfolder of the skin folder and returns it as a
        /// Cursor, or returns Cursors.Default when loading fails. A copy of the default cursor's
        /// handle is first kept in SavedCursor as an Icon.
        /// </summary>
        public static Cursor SetBusyCursor()
        {          
            IntPtr BusyCursorHandle = LoadCursorFromFile(modConsts.SpecialSkinFolder + "\\Cursors\\busyCursor.cur");
            SavedCursor = Icon.FromHandle(Cursors.Default.CopyHandle());


            if (BusyCursorHandle == IntPtr.Zero)
            {
                WriteErrorToFile("Functions", "SetBusyCursor", 0, 0, "Error loading cursor from file.");
               return Cursors.Default;
            }
            else
            {
               return new Cursor(BusyCursorHandle);
            }
        }
        public static Cursor SetDefaultCursor()
        {           
            return Cursors.Default;
        }

        private static Icon SavedCursor;

        #endregion

        #region ConvertString to Words

        /// <summary>
        /// Inserts a space before every digit or uppercase letter after the first character, unless
        /// the previous character was white space. 'MaxTemp2' gives 'Max Temp 2', 'ABC' gives 'A B
        /// C', and 'Max Temp' stays as it is. Null or empty input is returned unchanged and logged.
        /// </summary>
        public static object SplitStringToWords(string str)
        {
            string strToReturn = null;
            bool white_space = false;

            if (str != null && !string.IsNullOrEmpty(str))
            {
                strToReturn = str[0].ToString();
                string remain_chars = str.Substring(1, str.Length - 1);
          
                for(int i = 0; i<remain_chars.Length;i++)
                {
                    char current_char = remain_chars[i];
                    if (char.IsDigit(current_char) | char.IsUpper(current_char))
                    {
                        if (!white_space)
                        {
                            strToReturn += " ";
                        }
                    }
                    if (char.IsWhiteSpace(current_char))
                    {
                        white_space = true;
                    }
                    else
                    {
                        white_space = false;
                    }
                    strToReturn += current_char;
                }
            }
            else
            {
                strToReturn = str;
                WriteErrorToFile("Functions", "SplitStringToWords", 0, 0, "String is null or empty.");
            }
     
            return strToReturn;

        }
        public static string StringToCapitalFirstLetters(string str)
        {
            return StringToCapitalFirstLetters(str, defaultculture);
        }
        /// <summary>
        /// Lower-cases the text, then title-cases it with the culture's TextInfo, so 'hELLO wORLD'
        /// gives 'Hello World'; the one-argument overload uses en-US.
        /// </summary>
        public static string StringToCapitalFirstLetters(string str, CultureInfo culture)
        {
            string TextToReturn = null;

            TextInfo myTI = culture.TextInfo;
            TextToReturn = myTI.ToTitleCase(str.ToLower());

            return TextToReturn;
        }

       
        #endregion
        #region Units conversion

        /// <summary>
        /// Formats a temperature with one decimal, converting between F and C when the units
        /// differ. The inputs 10000 and 10100 print as '- - -' and 'N/A'. From C to F, 20 gives
        /// 68.0; a C value of exactly 0 prints 32.0 only with ShowFZero and 0.0 otherwise. From F
        /// to C, 68 gives 20.0, and matching units print the value unchanged.
        /// </summary>
        public static string TempToView(TempUnits OriginalUnit, TempUnits Unit, float temp, bool ShowFZero = false)
        {

            const float DefualtTemperature = 10000.0f;
            const float NonRelevantTemperature = 10100.0f;

            const float CelsiusToFahrenheitA = 32.0f;
            const double CelsiusToFahrenheitB = 1.8;


            if (OriginalUnit == TempUnits.F && Unit == TempUnits.C)
            {
                if (temp == DefualtTemperature)
                    return "- - -";
                else if (temp == NonRelevantTemperature)
                    return "N/A";
                else
                    return string.Format("{0:0.0}", ((temp - CelsiusToFahrenheitA) / CelsiusToFahrenheitB));
            }
            else if ((OriginalUnit == TempUnits.C) && Unit == TempUnits.F)
            {
                if (temp == 0)
                    if (ShowFZero)
                        return "32.0";
                    else
                        return string.Format("{0:0.0}", 0);
                if (temp == DefualtTemperature)
                    return "- - -";
                else if (temp == NonRelevantTemperature)
                    return "N/A";
                else
                {
                    switch (Unit)
                    {
                        case TempUnits.F:
                            return string.Format("{0:0.0}", ((CelsiusToFahrenheitB * temp) + CelsiusToFahrenheitA));
                        case TempUnits.C:
                            return string.Format("{0:0.0}", temp);
                        default:
                            break;
                    }
                    return string.Format("{0:0.0}", temp);
                }
            }
            else
                return string.Format("{0:0.0}", temp);
    }

        /// <summary>
        /// Formats a weight, multiplying by 2.2026 from KG to LB and dividing by it from LB to KG.
        /// It uses three decimals by default, two when the target is LB, and none with
        /// CompleteNumber, so 10 KG shown in LB gives 22.03.
        /// </summary>
        public static string WeightToView(WeightUnits OriginalUnit, WeightUnits Unit, float weight, bool CompleteNumber = false)
        {
            string FormatString = "{0:0.000}";
            if (Unit == WeightUnits.LB)
            {
                FormatString = "{0:0.00}";
            }

            if (CompleteNumber)
            {
                FormatString = "{0:0}";
            }
            

            if ((OriginalUnit == WeightUnits.KG) && Unit == WeightUnits.LB)
                return string.Format(FormatString, (weight * 2.2026));
            else if ((OriginalUnit == WeightUnits.LB) && Unit == WeightUnits.KG)
                return string.Format(FormatString, (weight / 2.2026));
            else
                return string.Format(FormatString, weight);

        }

        /// <summary>
        /// Multiplies by 1.699 from CFM to M3H and divides by it the other way; any other pair
        /// returns Cap unchanged.
        /// </summary>
        public static float CapacityToView(CapcityUnits OriginalUnit, CapcityUnits Unit, float Cap)
        {
            if ((OriginalUnit == CapcityUnits.M3H) && Unit == CapcityUnits.CFM)
                return (float)((Cap / 1.699));
            else if ((OriginalUnit == CapcityUnits.CFM) && Unit == CapcityUnits.M3H)
                return (float)((Cap * 1.699));
            else
                return Cap;

        }

        /// <summary>
        /// Converts with the shown factors and rounds the result to one decimal through text: 1 in
        /// NON_METRIC becomes 0.1 in METERIC, since 1 / 0.0001450377378 × 0.00001 is about 0.069.
        /// Matching units also go through the one-decimal rounding.
        /// </summary>
        public static float PsiToView(LengthUnits OriginalUnit, LengthUnits Unit, float PSI)
        {
            float TempPSI = 0;
            if (OriginalUnit == LengthUnits.NON_METRIC && Unit == LengthUnits.METERIC)
            {
                PSI = (float)(PSI / 0.0001450377378);
                TempPSI = (float)(PSI * 0.00001);
            }
            else if ((OriginalUnit == LengthUnits.METERIC) && Unit == LengthUnits.NON_METRIC)
            {
                PSI = (float)(PSI / 0.00001);
                TempPSI = (float)(PSI * 0.0001450377378);
            }
            else
            {
                TempPSI = PSI;
            }
            return Convert.ToSingle(string.Format("{0:0.0}",TempPSI)); 
        }


        /// <summary>
        /// Divides by the factor of OriginalUnit (skipped for NONE) and multiplies by the factor of
        /// Unit, both read from m_arraySngPressureFactor at the enum's numeric value, then formats
        /// with the matching pattern. From the unit at index 2 (factor 1) to the unit at index 4
        /// (factor 0.10197), 100 gives 10.20.
        /// </summary>
        public static object PressureToView(PressureUnits OriginalUnit, PressureUnits Unit, float Pressure)
        {
            if(OriginalUnit != PressureUnits.NONE)
            {
                Pressure = Pressure / m_arraySngPressureFactor[(int)OriginalUnit];
            }
        
            m_objConvertedValue = Pressure * m_arraySngPressureFactor[(int)Unit];
            return string.Format(m_arrayStrPressureDisplayFormat[(int)Unit], m_objConvertedValue);
        }

        /// <summary>
        /// Indexed by the numeric PressureUnits value, so both arrays must stay in that enum's
        /// order.
        /// </summary>
        private static readonly float[] m_arraySngPressureFactor = new float[] {0.00999f, 0.0040147f, 1f, 0.010197f, 0.10197f, 0f};
        private static readonly string[] m_arrayStrPressureDisplayFormat = new string[] {"{0:0.000}", "{0:0.000}", "{0:0}", "{0:0.000}", "{0:0.00}", "{0:0}"};
        

        /// <summary>
        /// Converts to METER_SEC first by dividing by the source factor, then multiplies by the
        /// target factor and formats with one decimal, or none for FEET_MIN. 36 KM_H shown in
        /// MILE_H gives 22.4.
        /// </summary>
        public static string WindSpeedView(SpeedUnits OriginalUnit, SpeedUnits Unit, float Wind)
        {
            switch (OriginalUnit)
            {
                case SpeedUnits.KM_H:
                    Wind = (float)((Wind / 3.6));
                    break;
                case SpeedUnits.MILE_H:
                    Wind = (float)((Wind / 2.2369));
                    break;
                case SpeedUnits.METER_SEC:
                    Wind = Wind;
                    break;
                case SpeedUnits.FEET_SEC:
                    Wind = (float)((Wind / 3.2808));
                    break;
                case SpeedUnits.FEET_MIN:
                    Wind = (float)((Wind / 196.848));
                    break;
                default:
                    Wind = Wind;
                    break;
            }

            switch (Unit)
            {
                case SpeedUnits.KM_H:
                    return string.Format("{0:0.0}", ((Wind * 3.6)));
                case SpeedUnits.MILE_H:
                    return string.Format("{0:0.0}", ((Wind * 2.2369)));
                case SpeedUnits.METER_SEC:
                    return string.Format("{0:0.0}", (Wind));
                case SpeedUnits.FEET_SEC:
                    return string.Format("{0:0.0}", ((Wind * 3.2808)));
                case SpeedUnits.FEET_MIN:
                    return string.Format("{0:0}", ((Wind * 196.848))); 
                default:
                    return string.Format("{0:0.0}", (Wind));
            }

        }

        /// <summary>
        /// Multiplies by 2.54 from INCH to MM and divides by it from MM to INCH, so 2 gives 5.08
        /// going to MM.
        /// </summary>
        public float RainConvertView(RainUnits OriginalUnit, RainUnits Unit, Int16 rain, DataDirection data_direction)
        {
            if ((OriginalUnit == RainUnits.INCH) && Unit == RainUnits.MM)
                return (float)((rain * 2.54));
            else if ((OriginalUnit == RainUnits.MM) && Unit == RainUnits.INCH)
                return (float)((rain / 2.54));
            else
                return (rain);
        }
        #endregion
    }
}
