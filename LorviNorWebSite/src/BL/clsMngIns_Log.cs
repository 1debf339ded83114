/*
 * Sets up a logging manager that writes every entry to one file writer, registered under the key
 * "Log", with a one-second log timer interval. Each public method gets a message of one kind from
 * the base class's factory methods and passes it to AddToLog under that same key. The exception
 * method also builds a "System error" text, stores it as the entry's Message field and returns it
 * to the caller.
 */
using System;
using System.Collections.Concurrent;

using LorviNor.Helpers.Logger;
using LorviNor.Helpers.Validation;

namespace LorviNor.WebSite.BL
{
    public class clsMngIns_Log : clsHelperMngBase_Log
    {
        //===========Private Members=========================
        private const string _logName = "Log";

        //===========Ctor=========================
        public clsMngIns_Log() : base() { }

        //===========Methods=========================
        protected override void DefineComponent()
        {
            _LogTimerIntervalInSec = 1;
            // A fresh dictionary is made each time, so the TryAdd below always succeeds.
            _LogWriters = new ConcurrentDictionary<string, clsHelperBase_LogWriter>();

            // The file path comes from the LogFileName setting, with path variables parsed and the
            // drive switched to D when that drive exists.
            clsHelperBase_LogWriter lWriter = new clsHelper_LogWriterFile<eLogFieldType>(Helpers.clsHelperMngStat_Validations.ChangePathToDriveDIfExists(
                                                                                               Helpers.clsHelperMngStat_Path.ParsePathVaribles(clsMngStat_AppSettings.LogFileName)),
                                                                                         100L, false);
            _LogWriters.TryAdd(_logName, lWriter);
        }

        public override string AddExceptionMessageToLog(Exception prmException, string prmMetaData) { return AddExceptionMessageToLog(prmException, prmMetaData, true); }
        public string AddExceptionMessageToLog(Exception prmException, string prmMetaData, bool prmUseHttpContext)
        {
            //Parameters
            string lMsg;
            
            //Logging
            clsHelper_LogMessage lLm = CreateExceptionMessage(prmException, prmMetaData, out lMsg);

            // If formatting the text throws, a fixed error text is logged and returned instead.
            string lMsgToClient;
            try
            {
                lMsgToClient = $"System error: '{lMsg}'";
            }
            catch (Exception)
            {
                lMsgToClient = "Exception_ErrorOccurredDuringTheServerProcess";
            }

            lLm.Fields.TryAdd((int)eLogFieldType.Message, lMsgToClient);

            AddToLog(_logName, lLm);

            // The caller gets exactly the text that was logged.
            return lMsgToClient;
        }

        public void AddInfoMessageToLog(string prmMsg)
        {
            clsHelper_LogMessage lLm = CreateInfoMessage(prmMsg);
            AddToLog(_logName, lLm);
        }

        public void AddFullLogDetailsModeInfoMassageToLog(string prmMsg)
        {
            // The comparison is trimmed and case-insensitive, so a setting of " FULL " still
            // enables these messages.
            if (clsMngStat_AppSettings.LogDetailsMode.Trim().ToLower() == eLogDetailsMode.Full.ToString().Trim().ToLower())
            {
                AddInfoMessageToLog(prmMsg);
            }
        }

        public void AddPerformanceMessageToLog()
        {
            clsHelper_LogMessage lLm = CreatePerformanceMessage();
            AddToLog(_logName, lLm);
        }

        public void AddOperationMessageToLog()
        {
            clsHelper_LogMessage lLm = CreateOperationMessage();
            AddToLog(_logName, lLm);
        }
    }
}
