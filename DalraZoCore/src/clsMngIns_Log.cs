/*
 * Builds structured log messages and routes them to named writers kept in the inherited
 * _LogWriters dictionary, picking file or database writers by clsMngStat_AppSettings.RuntimeMode.
 * DefineComponent registers one file writer, under the main name in Timmy and Simulators modes and
 * under the secondary name otherwise. SetMainLogger then adds the main writer for the other modes:
 * a database writer in Gateway mode (falling back to a file writer), and a file writer elsewhere.
 * The public Add... methods create a message through the base class, fill its fields through
 * addLogActionTypeFields and the gateway helpers, and hand it to addToLoggers. addToLoggers
 * chooses the writers from the runtime mode, the SQL-ready flag and the write-all-to-file setting;
 * exception and all-logs methods also force the secondary writer and flush, and the Full variants
 * do nothing unless LogDetailsMode is Full.
 */
using System;
using System.Collections.Concurrent;
using System.Data;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Helpers;
using DalraZo.Helpers.Data;
using LorviNor.Helpers.Logger;
using clsHelperMngBase_Log = DalraZo.Helpers.Logger.clsHelperMngBase_Log;
using DalraZo.Helpers.Validation;

namespace DalraZo.Core
{
    /// <summary>
    /// Represents the main Log business wrapper manager instance.
    /// </summary>
    public class clsMngIns_Log : clsHelperMngBase_Log
    {

        #region Consts

        /// <summary>
        /// Key of the main writer in _LogWriters; addToLoggers and AddToLog look writers up by this
        /// exact string.
        /// </summary>
        private const string c_mainLoggerName = "MainLoggerName";

        /// <summary>
        /// Key of the secondary writer in _LogWriters. Outside Timmy and Simulators modes it is the
        /// file writer that DefineComponent registers, and it also receives writer failures from
        /// mainLoggerWriter_OnLogException.
        /// </summary>
        private const string c_seconderyLoggerName = "SeconderyLoggerName";

        #endregion

        #region Properties

        /// <summary>
        /// Holds the Database Log table name.
        /// </summary>
        public string DbLogsTableName { get; set; }

        /// <summary>
        /// Holds the latest server to gateway time gap data object.
        /// </summary>
        public clsServerGatewayTimeGapData ServerGatewayTimeGapDataObj { get; set; }

        /// <summary>
        /// Read only by addToLoggers in Gateway mode. While true, messages go to the main writer
        /// and, unless forced or IsWriteAllLogToFile is set, skip the secondary writer; while
        /// false, the main writer is skipped and every message goes to the secondary writer.
        /// </summary>
        public bool IsSqlLogsDataBaseReady { get; set; }

        #endregion

        #region CTor

        public clsMngIns_Log()
        {
            // Starts true, so Gateway-mode messages go to the main writer until some caller clears
            // the flag.
            IsSqlLogsDataBaseReady = true;
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Sets up the writer dictionary before any logging. Only one writer is registered here;
        /// the main writer for the non-Timmy, non-Simulators modes is added later by SetMainLogger,
        /// so those modes have only the secondary writer until it is called.
        /// </summary>
        protected override void DefineComponent()
        {
            // Sets the inherited log timer interval to one second.
            _LogTimerIntervalInSec = 1;
            // Replaces the dictionary, so any writers registered before this call are dropped.
            _LogWriters = new ConcurrentDictionary<string, clsHelperBase_LogWriter>();
            // In Timmy and Simulators modes the file writer is the main writer. SetMainLogger adds
            // nothing for these modes, and addToLoggers only ever writes to the main writer for
            // them.
            if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Timmy || clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Simulators)
            {
                // The file writer uses the per-mode file name and size limit computed by the two
                // helpers below; no OnLogException handler is attached here.
                clsHelperBase_LogWriter mainLoggerWriter = new clsHelper_LogWriterFile<eLogFieldType>(GetTextLogFileName(), getMaxLogFileSizeInMegabytes(), false);                
                _LogWriters.TryAdd(c_mainLoggerName, mainLoggerWriter);
            }                 
            else
            {
                // In every other mode the same kind of file writer is registered as the secondary
                // writer. It serves as the file copy next to the main writer that SetMainLogger
                // adds.
                clsHelperBase_LogWriter seconderyLoggerWriter = new clsHelper_LogWriterFile<eLogFieldType>(GetTextLogFileName(), getMaxLogFileSizeInMegabytes(), false);
                _LogWriters.TryAdd(c_seconderyLoggerName, seconderyLoggerWriter);
            }
        }

        /// <summary>
        /// Returns the configured maximum log file size, except that Timmy and Simulators modes
        /// lower the default to 5 MB. An explicit non-default setting is kept in every mode.
        /// </summary>
        private int getMaxLogFileSizeInMegabytes()
        {
            int loggerMaxSize = clsMngStat_AppSettings.MaxLogFileSizeInMegabytes;
            // The override applies only when the setting still equals
            // C_DefaultMaxLogFileSizeInMegabytes. For example, a default value in Simulators mode
            // yields 5, while a configured 20 stays 20.
            if(loggerMaxSize == clsMngStat_AppSettings.C_DefaultMaxLogFileSizeInMegabytes)
            {
                switch(clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Timmy:
                    case eRuntimeModes.Simulators:
                        loggerMaxSize = 5;
                        break;
                    case eRuntimeModes.Server:
                        break;
                    default:
                        break;
                }
            }
            return loggerMaxSize;
        }

        /// <summary>
        /// Builds the text log path from LogFileName: path variables are expanded first, then the
        /// runtime mode is inserted before the .txt extension.
        /// </summary>
        private string GetTextLogFileName()
        {
            // The Replace below acts on every ".txt" in the expanded path. For example,
            // Logs\app.txt in Gateway mode becomes Logs\app.Gateway.txt, and a name without ".txt"
            // is left unchanged.
            var parsedLogFilName = clsHelperMngStat_Path.ParsePathVaribles(clsMngStat_AppSettings.LogFileName);
            //prepair log file name 
            parsedLogFilName = parsedLogFilName.Replace(".txt", string.Format(".{0}.txt", clsMngStat_AppSettings.RuntimeMode));

            //Change the file path to D Drive
            if(clsMngStat_AppSettings.RuntimeMode != eRuntimeModes.Server)
            {
                // Server mode keeps the configured location; every other mode passes the path
                // through ChangePathToDriveDIfExists.
                parsedLogFilName = clsHelperMngStat_Validations.ChangePathToDriveDIfExists(parsedLogFilName);
            }

            return parsedLogFilName;
        }

        #endregion

        /// <summary>
        /// Sets the main Logger.
        /// </summary>
        public void SetMainLogger()
        {
            // Stays null for Timmy and Simulators, so nothing is added for them; their main writer
            // already comes from DefineComponent.
            clsHelperBase_LogWriter mainLoggerWriter = null;
            switch (clsMngStat_AppSettings.RuntimeMode)
            {
                case eRuntimeModes.Gateway:
                    try
                    {
                        // The table name is stored on the instance before the writer is built, so
                        // DbLogsTableName is set even when the database writer creation fails.
                        DbLogsTableName = @"[VelvonoWeb].[tb_LogEvents]";                        
                        // A helper is created with the connection string and disposed right away,
                        // before the database writer is built. If its construction throws, the
                        // catch below replaces the database writer with a file writer.
                        using (clsHelperMngIns_AdoDataSet adoDataSetHelper = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                        {
                        }

                        mainLoggerWriter = new clsHelper_LogWriterDb<eLogFieldType>(clsMngStat_AppSettings.ConnectionString, DbLogsTableName);
                    }
                    catch(Exception ex)
                    {
                        // Records the failure before the fallback writer exists. In Gateway mode
                        // this goes through addToLoggers to whatever writers are already
                        // registered, which at this point is normally only the secondary file
                        // writer.
                        AddExceptionMessageToLog(ex, "clsMngIns_Log.SetMainLogger");
                        // The fallback file writer uses the same path as the secondary writer from
                        // DefineComponent, so both names then write to the same Gateway-mode file.
                        mainLoggerWriter = new clsHelper_LogWriterFile<eLogFieldType>(GetTextLogFileName(), getMaxLogFileSizeInMegabytes(), false);
                    }
                    break;
                case eRuntimeModes.Timmy:
                    break;
                case eRuntimeModes.Simulators:
                    break;
                // Web, Server and any other mode get a file writer as the main writer, next to the
                // secondary file writer from DefineComponent.
                default:
                    mainLoggerWriter = new clsHelper_LogWriterFile<eLogFieldType>(GetTextLogFileName(), getMaxLogFileSizeInMegabytes(), false);
                    break;
            }
            // TryAdd does not replace an existing key. If SetMainLogger runs twice, the first main
            // writer stays and the newly built one is not registered, although its handler is
            // still attached.
            if (mainLoggerWriter != null)
            {
                // Only writers created here report their failures to
                // mainLoggerWriter_OnLogException; the writers from DefineComponent have no
                // handler attached.
                mainLoggerWriter.OnLogException += new clsHelper_OnLogException(mainLoggerWriter_OnLogException);
                _LogWriters.TryAdd(c_mainLoggerName, mainLoggerWriter);                
            }
        }

        /// <summary>
        /// Turns a writer failure into an exception log entry with the same "System error" text as
        /// the public exception methods. It writes only to the secondary writer.
        /// </summary>
        private void mainLoggerWriter_OnLogException(Exception prmException, string prmFriendlyMessage)
        {
            string exceptionMessage;
            clsHelper_LogMessage logMessage = this.CreateExceptionMessage(prmException, prmFriendlyMessage, out exceptionMessage);
            string returnMsg = string.Format("System error: '{0}'", exceptionMessage);
            logMessage.Fields.TryAdd(eLogFieldType.LogMessage, returnMsg);            
            // Calls AddToLog with the secondary name directly instead of addToLoggers. In most
            // modes addToLoggers would pass the message back to the main writer that just raised
            // the failure.
            AddToLog(c_seconderyLoggerName, logMessage);
        }

        /// <summary>
        /// Overrides the base exception entry point. It uses the ExceptionOccur action type, no
        /// gateway data and no sender.
        /// </summary>
        public override string AddExceptionMessageToLog(Exception prmException, string prmMetaData)
        {
            return AddExceptionMessageToLog(prmException, prmMetaData, eLogActionType.ExceptionOccur, null, null, null, null);
        }

        public string AddExceptionMessageToLog(Exception prmException, string prmMetaData, string prmSender)
        {
            return AddExceptionMessageToLog(prmException, prmMetaData, eLogActionType.ExceptionOccur, null, null, null, prmSender);
        }

        public string AddExceptionMessageToLog(Exception prmException, string prmMetaData, eLogActionType prmLogActionType, IGatewayRequest prmGatewayRequest = null)
        {
            return AddExceptionMessageToLog(prmException, prmMetaData, prmLogActionType, prmGatewayRequest, null, null, null);
        }

        public string AddExceptionMessageToLog(Exception prmException, string prmMetaData, eLogActionType prmLogActionType, IGatewayRequest prmGatewayRequest, clsGatewayInfo prmGatewayInfo, string prmGatewayConnectionId)
        {
            return AddExceptionMessageToLog(prmException, prmMetaData, prmLogActionType, prmGatewayRequest, prmGatewayInfo, prmGatewayConnectionId, null);
        }

        /// <summary>
        /// Central exception logger. Fields are added in a fixed order: action type, request
        /// metadata, gateway info, message, sender. With dictionary TryAdd the first value for a
        /// key is kept, so a GatewayName or GatewayConnectionId from the request metadata takes
        /// precedence over the same field from prmGatewayInfo.
        /// </summary>
        public string AddExceptionMessageToLog(Exception prmException, string prmMetaData, eLogActionType prmLogActionType, IGatewayRequest prmGatewayRequest, clsGatewayInfo prmGatewayInfo, string prmGatewayConnectionId, string prmSender)
        {
            string exceptionMessage;
            clsHelper_LogMessage logMessage = this.CreateExceptionMessage(prmException, prmMetaData, out exceptionMessage);
            addLogActionTypeFields(prmLogActionType, logMessage);
            addGatewayRequestMetadataFields(prmGatewayRequest, logMessage);
            addGatewayInfoFields(prmGatewayInfo, logMessage, prmGatewayConnectionId);
            // The returned text and the LogMessage field are the same string. For example, an
            // exception message "timeout" gives System error: 'timeout'.
            string returnMsg = string.Format("System error: '{0}'", exceptionMessage);
            logMessage.Fields.TryAdd(eLogFieldType.LogMessage, returnMsg);            
            // A blank or whitespace sender is not recorded.
            if(!string.IsNullOrWhiteSpace(prmSender))
            {
                logMessage.Fields.TryAdd(eLogFieldType.Sender, prmSender);
            }            
            // Passing true also sends the entry to the secondary writer in modes that have one,
            // and Flush then writes it out at once instead of waiting for the timer.
            addToLoggers(logMessage, true);
            Flush();
            return returnMsg;
        }

        /// <summary>
        /// Same as the four-argument-plus-info overload, but the gateway fields come from a
        /// clsMngIns_GatewayData object instead of clsGatewayInfo.
        /// </summary>
        public string AddExceptionMessageToLog_New(Exception prmException, string prmMetaData, eLogActionType prmLogActionType, IGatewayRequest prmGatewayRequest, clsMngIns_GatewayData prmGatewayData, string prmGatewayConnectionId)
        {
            return AddExceptionMessageToLog_New(prmException, prmMetaData, prmLogActionType, prmGatewayRequest, prmGatewayData, prmGatewayConnectionId, null);
        }

        /// <summary>
        /// Works the same way as the clsGatewayInfo version above. The only difference is which
        /// addGatewayInfoFields overload reads the gateway data.
        /// </summary>
        public string AddExceptionMessageToLog_New(Exception prmException, string prmMetaData, eLogActionType prmLogActionType, IGatewayRequest prmGatewayRequest, clsMngIns_GatewayData prmGatewayData, string prmGatewayConnectionId, string prmSender)
        {
            string exceptionMessage;
            clsHelper_LogMessage logMessage = this.CreateExceptionMessage(prmException, prmMetaData, out exceptionMessage);
            addLogActionTypeFields(prmLogActionType, logMessage);
            addGatewayRequestMetadataFields(prmGatewayRequest, logMessage);
            addGatewayInfoFields(prmGatewayData, logMessage, prmGatewayConnectionId);
            string returnMsg = string.Format("System error: '{0}'", exceptionMessage);
            logMessage.Fields.TryAdd(eLogFieldType.LogMessage, returnMsg);
            if (!string.IsNullOrWhiteSpace(prmSender))
            {
                logMessage.Fields.TryAdd(eLogFieldType.Sender, prmSender);
            }            
            addToLoggers(logMessage, true);
            Flush();
            return returnMsg;
        }

        /// <summary>
        /// Info entries written this way have the Empty action type and no sender. They go only to
        /// the default writers chosen by addToLoggers and are not flushed.
        /// </summary>
        public void AddInfoMessageToLog(string prmMsg)
        {
            AddInfoMessageToLog(prmMsg, eLogActionType.Empty, null);
        }

        public void AddInfoMessageToLog(string prmMsg, eLogActionType prmLogActionType)
        {
            AddInfoMessageToLog(prmMsg, prmLogActionType, null);
        }

        /// <summary>
        /// Unlike AddInfoMessageToAllLogs, this does not force the secondary writer or flush, so
        /// the entry waits for the writer's own timer-driven output.
        /// </summary>
        public void AddInfoMessageToLog(string prmMsg, eLogActionType prmLogActionType, string prmSender)
        {
            clsHelper_LogMessage logMessage = this.CreateInfoMessage(prmMsg);
            if (!string.IsNullOrWhiteSpace(prmSender))
            {
                logMessage.Fields.TryAdd(eLogFieldType.Sender, prmSender);
            }            
            addLogActionTypeFields(prmLogActionType, logMessage);
            addToLoggers(logMessage);
        }

        /// <summary>
        /// Sends an info entry to the main and secondary writers and flushes, in the same way as
        /// the exception methods.
        /// </summary>
        public void AddInfoMessageToAllLogs(string prmMsg)
        {
            AddInfoMessageToAllLogs(prmMsg, eLogActionType.Empty);
        }

        public void AddInfoMessageToAllLogs(string prmMsg, eLogActionType prmLogActionType)
        {
            AddInfoMessageToAllLogs(prmMsg, prmLogActionType, null);
        }

        public void AddInfoMessageToAllLogs(string prmMsg, eLogActionType prmLogActionType, string prmSender)
        {
            clsHelper_LogMessage logMessage = this.CreateInfoMessage(prmMsg);
            if (!string.IsNullOrWhiteSpace(prmSender))
            {
                logMessage.Fields.TryAdd(eLogFieldType.Sender, prmSender);
            }            
            addLogActionTypeFields(prmLogActionType, logMessage);
            // Forcing the secondary writer matters only in Gateway and the default modes; in Timmy
            // and Simulators modes addToLoggers still writes to the main writer only.
            addToLoggers(logMessage, true);
            Flush();
        }

        /// <summary>
        /// Logs only when LogDetailsMode matches Full after trimming and lower-casing both sides,
        /// so "  FULL " also matches; any other value drops the message.
        /// </summary>
        public void AddFullSignalRServerEventMessageToLog(string prmMsg, eLogActionType prmLogActionType, eSignalRClientType prmSignalRClientType, IGatewayRequest prmGatewayRequest, clsGatewayInfo prmGatewayInfo, string prmUserToken, string prmCurrentConnectionId, string prmFarmConnectionToken)
        {            
            if (clsMngStat_AppSettings.LogDetailsMode.Trim().ToLower() == eLogDetailsMode.Full.ToString().Trim().ToLower())
            {
                AddSignalRServerEventMessageToLog(prmMsg, prmLogActionType, prmSignalRClientType, prmGatewayRequest, prmGatewayInfo, prmUserToken, prmCurrentConnectionId, prmFarmConnectionToken);
            }
        }

        /// <summary>
        /// Records a SignalR server event. The client type is always recorded, and the tokens and
        /// connection ids only when they are not blank.
        /// </summary>
        public void AddSignalRServerEventMessageToLog(string prmMsg, eLogActionType prmLogActionType, eSignalRClientType prmSignalRClientType, IGatewayRequest prmGatewayRequest, clsGatewayInfo prmGatewayInfo, string prmUserToken, string prmCurrentConnectionId, string prmFarmConnectionToken)
        {
            clsHelper_LogMessage logMessage = this.CreateInfoMessage(prmMsg);
            addLogActionTypeFields(prmLogActionType, logMessage);            
            logMessage.Fields.TryAdd(eLogFieldType.SignalRClientType, prmSignalRClientType.ToString());
            if (!string.IsNullOrWhiteSpace(prmUserToken))
            {
                logMessage.Fields.TryAdd(eLogFieldType.UserToken, prmUserToken);
            }                        
            // The farm connection token is stored as GatewayConnectionId before request metadata
            // and gateway info are added. Under dictionary TryAdd it therefore wins over the
            // connection id in the request metadata.
            if (!string.IsNullOrWhiteSpace(prmFarmConnectionToken))
            {
                logMessage.Fields.TryAdd(eLogFieldType.GatewayConnectionId, prmFarmConnectionToken);
            }
            if (!string.IsNullOrWhiteSpace(prmCurrentConnectionId))
            {
                logMessage.Fields.TryAdd(eLogFieldType.CurrentConnectionId, prmCurrentConnectionId);
            }
            // addGatewayRequestMetadataFields also checks for null, so this guard only skips a
            // call that would have done nothing.
            if (prmGatewayRequest != null)
            {
                addGatewayRequestMetadataFields(prmGatewayRequest, logMessage);
            }
            // The farm token is passed again as the gateway connection id; if it was already added
            // above, TryAdd leaves the first value.
            addGatewayInfoFields(prmGatewayInfo, logMessage, prmFarmConnectionToken);
            addToLoggers(logMessage);
        }

        /// <summary>
        /// Full-mode wrapper: the gateway info entry is written only when LogDetailsMode is Full.
        /// </summary>
        public void AddFullGatewayInfoMessageToLog(string prmMsg, eLogActionType prmLogActionType, clsGatewayInfo prmGatewayInfo, string prmGatewayConnectionId)
        {
            if (clsMngStat_AppSettings.LogDetailsMode.Trim().ToLower() == eLogDetailsMode.Full.ToString().Trim().ToLower())
            {
                AddGatewayInfoMessageToLog(prmMsg, prmLogActionType, prmGatewayInfo, prmGatewayConnectionId);
            }
        }

        /// <summary>
        /// Logs gateway info without a connection id.
        /// </summary>
        public void AddGatewayInfoMessageToLog(string prmMsg, eLogActionType prmLogActionType, clsGatewayInfo prmGatewayInfo)
        {
            AddGatewayInfoMessageToLog(prmMsg, prmLogActionType, prmGatewayInfo, null);
        }

        public void AddGatewayInfoMessageToLog(string prmMsg, eLogActionType prmLogActionType, clsGatewayInfo prmGatewayInfo, string prmGatewayConnectionId)
        {
            clsHelper_LogMessage logMessage = this.CreateInfoMessage(prmMsg);
            addLogActionTypeFields(prmLogActionType, logMessage);
            addGatewayInfoFields(prmGatewayInfo, logMessage, prmGatewayConnectionId);
            addToLoggers(logMessage);
        }

        /// <summary>
        /// Same entry as the clsGatewayInfo overload, with gateway fields read from
        /// clsMngIns_GatewayData.
        /// </summary>
        public void AddGatewayInfoMessageToLog(string prmMsg, eLogActionType prmLogActionType, clsMngIns_GatewayData prmGatewayData, string prmGatewayConnectionId)
        {
            clsHelper_LogMessage logMessage = this.CreateInfoMessage(prmMsg);
            addLogActionTypeFields(prmLogActionType, logMessage);
            addGatewayInfoFields(prmGatewayData, logMessage, prmGatewayConnectionId);
            addToLoggers(logMessage);
        }

        /// <summary>
        /// Copies gateway identity from the user and system settings of clsMngIns_GatewayData. A
        /// null object adds nothing, including the connection id even when one is passed in.
        /// </summary>
        private void addGatewayInfoFields(clsMngIns_GatewayData prmGatewayData, clsHelper_LogMessage logMessage, string prmGatewayConnectionId)
        {
            if (prmGatewayData != null)
            {
                if(!string.IsNullOrWhiteSpace(prmGatewayData.GatewayData_UserSettings.GatewayName))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayName, prmGatewayData.GatewayData_UserSettings.GatewayName);
                }
                if (!string.IsNullOrWhiteSpace(prmGatewayData.GatewayData_UserSettings.GatewayAliasName))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayAliasName, prmGatewayData.GatewayData_UserSettings.GatewayAliasName);
                }
                if (!string.IsNullOrWhiteSpace(prmGatewayData.GatewayData_UserSettings.GatewayToken))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayToken, prmGatewayData.GatewayData_UserSettings.GatewayToken);
                }
                // GatewayType is added as its enum name with no blank check, so it is present
                // whenever the gateway data is not null.
                logMessage.Fields.TryAdd(eLogFieldType.GatewayType, prmGatewayData.GatewayData_UserSettings.GatewayType.ToString());
                if (!string.IsNullOrWhiteSpace(prmGatewayData.GatewayData_SystemSettings.GatewayVersion))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayVersion, prmGatewayData.GatewayData_SystemSettings.GatewayVersion);
                }
                // Blank connection ids are not recorded.
                if (!string.IsNullOrWhiteSpace(prmGatewayConnectionId))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayConnectionId, prmGatewayConnectionId);
                }
            }            
        }

        /// <summary>
        /// Copies gateway identity from clsGatewayInfo; each text field is recorded only when it is
        /// not blank.
        /// </summary>
        private void addGatewayInfoFields(clsGatewayInfo prmGatewayInfo, clsHelper_LogMessage logMessage, string prmGatewayConnectionId)
        {
            // When prmGatewayInfo is null nothing is added here, so a connection id passed with
            // null info is dropped.
            if (prmGatewayInfo != null)
            {
                if (!string.IsNullOrWhiteSpace(prmGatewayInfo.GatewayName))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayName, prmGatewayInfo.GatewayName);
                }
                if (!string.IsNullOrWhiteSpace(prmGatewayInfo.GatewayAliasName))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayAliasName, prmGatewayInfo.GatewayAliasName);
                }
                if (!string.IsNullOrWhiteSpace(prmGatewayInfo.GatewayToken))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayToken, prmGatewayInfo.GatewayToken);
                }
                if (!string.IsNullOrWhiteSpace(prmGatewayInfo.GatewayName))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayType, prmGatewayInfo.GatewayType.ToString());
                }
                if (!string.IsNullOrWhiteSpace(prmGatewayInfo.GatewayVersion))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayVersion, prmGatewayInfo.GatewayVersion);
                }
                if (!string.IsNullOrWhiteSpace(prmGatewayConnectionId))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.GatewayConnectionId, prmGatewayConnectionId);
                }
            }

        }

        /// <summary>
        /// Full-mode-only trace entry for a SignalR client; the optional error text is recorded in
        /// the EntityState field.
        /// </summary>
        public void AddSignalR_TraceListenerClient_MessageToLog(string prmMsg, eLogActionType prmLogActionType, string prmCurrentConnectionId, string prmErrorStr = null)
        {
            if (clsMngStat_AppSettings.LogDetailsMode.Trim().ToLower() == eLogDetailsMode.Full.ToString().Trim().ToLower())
            {
                clsHelper_LogMessage logMessage = this.CreateInfoMessage(prmMsg);
                addLogActionTypeFields(prmLogActionType, logMessage);
                if (!string.IsNullOrWhiteSpace(prmCurrentConnectionId))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.CurrentConnectionId, prmCurrentConnectionId);
                }
                if (!string.IsNullOrWhiteSpace(prmErrorStr))
                {
                    // The error string is stored under EntityState; no dedicated error field is
                    // used.
                    logMessage.Fields.TryAdd(eLogFieldType.EntityState, prmErrorStr);
                }

                addToLoggers(logMessage);
            }

        }

        /// <summary>
        /// Server-side counterpart of the client trace method; the error argument is required here
        /// but is still skipped when blank.
        /// </summary>
        public void AddSignalR_TraceListenerServer_MessageToLog(string prmMsg, eLogActionType prmLogActionType, string prmCurrentConnectionId, string prmErrorStr)
        {
            if (clsMngStat_AppSettings.LogDetailsMode.Trim().ToLower() == eLogDetailsMode.Full.ToString().Trim().ToLower())
            {
                clsHelper_LogMessage logMessage = this.CreateInfoMessage(prmMsg);
                addLogActionTypeFields(prmLogActionType, logMessage);
                if (!string.IsNullOrWhiteSpace(prmCurrentConnectionId))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.CurrentConnectionId, prmCurrentConnectionId);
                }
                if (!string.IsNullOrWhiteSpace(prmErrorStr))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.EntityState, prmErrorStr);
                }
                addToLoggers(logMessage);
            }
        }

        /// <summary>
        /// Logs an info entry tagged with the request's metadata. A null request, or one without
        /// metadata, adds only the action type fields.
        /// </summary>
        public void AddRequestInfoMessageToLog(string prmMsg, eLogActionType prmLogActionType, IGatewayRequest prmGatewayRequest)
        {
            clsHelper_LogMessage logMessage = this.CreateInfoMessage(prmMsg);
            addLogActionTypeFields(prmLogActionType, logMessage);
            addGatewayRequestMetadataFields(prmGatewayRequest, logMessage);
            addToLoggers(logMessage);
        }

        /// <summary>
        /// Full-mode wrapper; the request defaults to null, which gives an entry with only the
        /// action type fields.
        /// </summary>
        public void AddFullRequestInfoMessageToLog(string prmMsg, eLogActionType prmLogActionType, IGatewayRequest prmGatewayRequest = null)
        {
            if (clsMngStat_AppSettings.LogDetailsMode.Trim().ToLower() == eLogDetailsMode.Full.ToString().Trim().ToLower())
            {
                AddRequestInfoMessageToLog(prmMsg, prmLogActionType, prmGatewayRequest);
            }
        }

        /// <summary>
        /// House number and command id come from the request metadata when a request is given. The
        /// explicit prmHouseNumber and prmCommandID are used only when prmGatewayRequest is null.
        /// </summary>
        public void AddCommandDataMessageToLog(string prmMsg, eLogActionType prmLogActionType, IGatewayRequest prmGatewayRequest, int? prmHouseNumber = null, int? prmCommandID = null, string prmSender = null)
        {
            clsHelper_LogMessage logMessage = this.CreateInfoMessage(prmMsg);
            addLogActionTypeFields(prmLogActionType, logMessage);
            if (prmGatewayRequest != null)
            {
                addGatewayRequestMetadataFields(prmGatewayRequest, logMessage);
            }
            else
            {
                // A null value is skipped; a value such as 12 is stored as the text "12".
                if (prmHouseNumber != null)
                {
                    logMessage.Fields.TryAdd(eLogFieldType.HouseNumber, prmHouseNumber.Value.ToString());
                }
                if (prmCommandID != null)
                {
                    logMessage.Fields.TryAdd(eLogFieldType.CommandID, prmCommandID.Value.ToString());
                }
            }
            if (!string.IsNullOrWhiteSpace(prmSender))
            {
                logMessage.Fields.TryAdd(eLogFieldType.Sender, prmSender);
            }
            addToLoggers(logMessage);
        }

        /// <summary>
        /// Full-mode wrapper around AddCommandDataMessageToLog with every optional argument passed
        /// through.
        /// </summary>
        public void AddFullCommandDataMessageToLog(string prmMsg, eLogActionType prmLogActionType, IGatewayRequest prmGatewayRequest = null, int? prmHouseNumber = null, int? prmCommandID = null, string prmSender = null)
        {
            if (clsMngStat_AppSettings.LogDetailsMode.Trim().ToLower() == eLogDetailsMode.Full.ToString().Trim().ToLower())
            {
                AddCommandDataMessageToLog(prmMsg, prmLogActionType, prmGatewayRequest, prmHouseNumber, prmCommandID, prmSender);
            }
        }

        /// <summary>
        /// Records a time gap measurement with the action type name as its message text. The gap
        /// and the latency are stored as millisecond values converted to text.
        /// </summary>
        public void AddServerGatewayTimeGapMessageToLog(clsServerGatewayTimeGapData prmServerGatewayTimeGapData, string prmGatewayName, string prmGatewayAliasName)
        {
            // The message text is the enum name itself, ServerGatewayTimeGap.
            clsHelper_LogMessage logMessage = this.CreateInfoMessage(eLogActionType.ServerGatewayTimeGap.ToString());
            addLogActionTypeFields(eLogActionType.ServerGatewayTimeGap, logMessage);
            // Unlike the other gateway helpers, the name and alias are added without a blank
            // check.
            logMessage.Fields.TryAdd(eLogFieldType.GatewayName, prmGatewayName);
            logMessage.Fields.TryAdd(eLogFieldType.GatewayAliasName, prmGatewayAliasName);
            logMessage.Fields.TryAdd(eLogFieldType.ServerGatewayTimeGap, prmServerGatewayTimeGapData.ServerGatewayTimeGapInMs.ToString());
            logMessage.Fields.TryAdd(eLogFieldType.ServerGatewayNetworkLatency, prmServerGatewayTimeGapData.ServerGatewayNetworkLatencyInMs.ToString());
            addToLoggers(logMessage);
        }

        /// <summary>
        /// Full-mode info entry with the Empty action type and no sender.
        /// </summary>
        public void AddFullLogDetailsModeInfoMassageToLog(string prmMsg)
        {
            AddFullLogDetailsModeInfoMassageToLog(prmMsg, eLogActionType.Empty, null);
        }

        public void AddFullLogDetailsModeInfoMassageToLog(string prmMsg, eLogActionType prmLogActionType)
        {
            AddFullLogDetailsModeInfoMassageToLog(prmMsg, prmLogActionType, null);
        }

        /// <summary>
        /// When LogDetailsMode is Full this is the same as AddInfoMessageToLog; otherwise nothing
        /// is logged.
        /// </summary>
        public void AddFullLogDetailsModeInfoMassageToLog(string prmMsg, eLogActionType prmLogActionType, string prmSender)
        {
            if (clsMngStat_AppSettings.LogDetailsMode.Trim().ToLower() == eLogDetailsMode.Full.ToString().Trim().ToLower())
            {
                AddInfoMessageToLog(prmMsg, prmLogActionType, prmSender);
            }
        }

        /// <summary>
        /// Writes the base class's operation message, tagged with the current runtime mode, through
        /// the normal writer selection.
        /// </summary>
        public void AddOperationMessageToLog()
        {
            clsHelper_LogMessage logMessage = this.CreateOperationMessage();
            logMessage.Fields.TryAdd(eLogFieldType.RuntimeMode, clsMngStat_AppSettings.RuntimeMode.ToString());
            addToLoggers(logMessage);
        }

        /// <summary>
        /// Copies the request metadata into log fields. In Gateway and Web modes it first calls an
        /// update method on the caller's metadata object, so every logging call with a request
        /// repeats that call.
        /// </summary>
        private void addGatewayRequestMetadataFields(IGatewayRequest prmGatewayRequest, clsHelper_LogMessage logMessage)
        {
            // Without both the request and its metadata no field is added and no update method
            // runs.
            if (prmGatewayRequest != null && prmGatewayRequest.GatewayRequestMetadata != null)
            {
                switch (clsMngStat_AppSettings.RuntimeMode)
                {
                    case eRuntimeModes.Gateway:
                        // This update runs before StepNumber is read below, so the logged step is
                        // whatever the update leaves in place.
                        prmGatewayRequest.GatewayRequestMetadata.UpdateGatewayStep();
                        // The time gap fields come from the instance's latest
                        // ServerGatewayTimeGapDataObj, not from the request, and are skipped while
                        // that object is null.
                        if(ServerGatewayTimeGapDataObj != null)
                        {
                            logMessage.Fields.TryAdd(eLogFieldType.ServerGatewayTimeGap, ServerGatewayTimeGapDataObj.ServerGatewayTimeGapInMs.ToString());
                            logMessage.Fields.TryAdd(eLogFieldType.ServerGatewayNetworkLatency, ServerGatewayTimeGapDataObj.ServerGatewayNetworkLatencyInMs.ToString());
                        }                        
                        break;
                    case eRuntimeModes.Web:
                        prmGatewayRequest.GatewayRequestMetadata.UpdateWebStep();
                        break;
                    case eRuntimeModes.Timmy:
                        break;
                    default:
                        break;
                }
                // Timestamps use the base TimeStampFormat and are added only when they have a
                // value.
                if (prmGatewayRequest.GatewayRequestMetadata.CreatedTimeStamp != null)
                {
                    logMessage.Fields.TryAdd(eLogFieldType.CreatedTimeStamp, prmGatewayRequest.GatewayRequestMetadata.CreatedTimeStamp.Value.ToString(clsHelperMngBase_Log.TimeStampFormat));
                }
                if (prmGatewayRequest.GatewayRequestMetadata.ServerTimeStamp != null)
                {
                    logMessage.Fields.TryAdd(eLogFieldType.ServerTimeStamp, prmGatewayRequest.GatewayRequestMetadata.ServerTimeStamp.Value.ToString(clsHelperMngBase_Log.TimeStampFormat));
                }
                // Unlike the user fields, the step, gateway, method and request id fields are
                // added without null or blank checks.
                logMessage.Fields.TryAdd(eLogFieldType.StepNumber, prmGatewayRequest.GatewayRequestMetadata.StepNumber.ToString());
                logMessage.Fields.TryAdd(eLogFieldType.GatewayName, prmGatewayRequest.GatewayRequestMetadata.GatewayName);
                logMessage.Fields.TryAdd(eLogFieldType.GatewayAliasName, prmGatewayRequest.GatewayRequestMetadata.GatewayAliasName);
                logMessage.Fields.TryAdd(eLogFieldType.GatewayConnectionId, prmGatewayRequest.GatewayRequestMetadata.GatewayConnectionId);
                if (!string.IsNullOrWhiteSpace(prmGatewayRequest.GatewayRequestMetadata.UserName))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.UserName, prmGatewayRequest.GatewayRequestMetadata.UserName);
                }
                if (!string.IsNullOrWhiteSpace(prmGatewayRequest.GatewayRequestMetadata.UserToken))
                {
                    logMessage.Fields.TryAdd(eLogFieldType.UserToken, prmGatewayRequest.GatewayRequestMetadata.UserToken);
                }
                logMessage.Fields.TryAdd(eLogFieldType.MethodName, prmGatewayRequest.GatewayRequestMetadata.MethodName);
                logMessage.Fields.TryAdd(eLogFieldType.SpecificGatewayRequestID, prmGatewayRequest.GatewayRequestMetadata.SpecificGatewayRequestID);
                if (prmGatewayRequest.GatewayRequestMetadata.HouseNumber != null)
                {
                    logMessage.Fields.TryAdd(eLogFieldType.HouseNumber, prmGatewayRequest.GatewayRequestMetadata.HouseNumber.Value.ToString());
                }
                if (prmGatewayRequest.GatewayRequestMetadata.CommandID != null)
                {
                    logMessage.Fields.TryAdd(eLogFieldType.CommandID, prmGatewayRequest.GatewayRequestMetadata.CommandID.Value.ToString());
                }
            }
        }

        /// <summary>
        /// Adds the runtime mode, the action type as both number and name, and an end-of-method
        /// flag. Every caller runs it before the other field helpers, so these keys are set first.
        /// </summary>
        private void addLogActionTypeFields(eLogActionType prmLogActionType, clsHelper_LogMessage logMessage)
        {
            logMessage.Fields.TryAdd(eLogFieldType.RuntimeMode, clsMngStat_AppSettings.RuntimeMode.ToString());
            logMessage.Fields.TryAdd(eLogFieldType.LogActionID, ((int)prmLogActionType).ToString());
            logMessage.Fields.TryAdd(eLogFieldType.LogActionType, prmLogActionType.ToString());
            // The flag is "1" only when the enum member carries a LogActionMetadataAttribute with
            // IsEndProcessAction set; otherwise it is "0".
            int LogActionTypeIsEndOfMethodAction = 0;
            // The enum member is looked up by its name. A value with no defined name formats as a
            // number, so GetMember returns an empty array and the flag stays 0.
            System.Reflection.MemberInfo[] memInfo = typeof(eLogActionType).GetMember(prmLogActionType.ToString());
            if(memInfo != null && memInfo.Length > 0)
            {
                var attributes = memInfo[0].GetCustomAttributes(typeof(LogActionMetadataAttribute), false);
                if(attributes != null && attributes.Length > 0)
                {
                    LogActionMetadataAttribute logActionIsEnd = attributes[0] as LogActionMetadataAttribute;
                    if(logActionIsEnd != null && logActionIsEnd.IsEndProcessAction)
                    {
                        LogActionTypeIsEndOfMethodAction = 1;
                    }
                }                
            }
            // The flag is always written, so every entry built through this helper carries "0" or
            // "1".
            logMessage.Fields.TryAdd(eLogFieldType.LogActionTypeIsEndOfMethodAction, LogActionTypeIsEndOfMethodAction.ToString());
        }

        /// <summary>
        /// Chooses writers by runtime mode. prmIsWriteToSeconderyLogger forces a copy to the
        /// secondary writer in Gateway and the default modes; Timmy and Simulators modes always use
        /// only the main writer.
        /// </summary>
        private void addToLoggers(clsHelper_LogMessage prmLogMessage, bool prmIsWriteToSeconderyLogger = false)
        {
            switch (clsMngStat_AppSettings.RuntimeMode)
            {
                case eRuntimeModes.Simulators:
                case eRuntimeModes.Timmy:
                    AddToLog(c_mainLoggerName, prmLogMessage);
                    break;
                case eRuntimeModes.Gateway:
                    // While the SQL flag is false the main writer is skipped entirely, and the
                    // code falls through to the secondary writer below.
                    if(IsSqlLogsDataBaseReady)
                    {
                        AddToLog(c_mainLoggerName, prmLogMessage);
                    }                        
                    // Returns after the main write only when all of these hold: a main writer is
                    // registered, the caller did not force the secondary writer,
                    // IsWriteAllLogToFile is off, and the SQL flag is true. For example, an info
                    // entry with the flag true stops here, while an exception entry continues to
                    // the secondary writer.
                    if ((_LogWriters.ContainsKey(c_mainLoggerName) && !prmIsWriteToSeconderyLogger) && 
                        (!clsMngStat_AppSettings.IsWriteAllLogToFile && IsSqlLogsDataBaseReady))
                    {
                        return;
                    }
                    // Reached when the main writer was skipped, is missing, or the entry must also
                    // go to the file writer.
                    AddToLog(c_seconderyLoggerName, prmLogMessage);
                    break;
                // Web, Server and other modes always write to the main writer, then also to the
                // secondary writer when no main writer is registered, when the caller forces it,
                // or when IsWriteAllLogToFile is set.
                default:
                    AddToLog(c_mainLoggerName, prmLogMessage);
                    // Before SetMainLogger runs there is no main writer in these modes, so this
                    // condition sends every entry to the secondary writer.
                    if ((!_LogWriters.ContainsKey(c_mainLoggerName) || prmIsWriteToSeconderyLogger) || clsMngStat_AppSettings.IsWriteAllLogToFile)
                    {
                        AddToLog(c_seconderyLoggerName, prmLogMessage);
                    }
                    break;
            }
        }
    }

}
