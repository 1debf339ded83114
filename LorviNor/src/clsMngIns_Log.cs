/*
 * Routes exception, info, performance and operation messages into one file-backed log writer
 * registered under the key "Log". DefineComponent builds the writer dictionary with a one-second
 * timer interval and reads the static LogFileName, so that name must be assigned before it runs.
 * Each Add method builds a message through a base-class Create helper and hands it to AddToLog
 * under the same key.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using LorviNor.Helpers.Logger;

namespace LorviNor
{
  public class clsMngIns_Log : clsHelperMngBase_Log
  {
    private const string _logName = "Log";

    public static string LogFileName { get; set; }

    public clsMngIns_Log() : base() { }

    protected override void DefineComponent()
    {
      _LogTimerIntervalInSec = 1; // in seconds
      _LogWriters = new ConcurrentDictionary<string, clsHelperBase_LogWriter>();
      clsHelperBase_LogWriter fileWriter = new clsHelper_LogWriterFile<eLogFieldType>(LogFileName, 100, false);
      _LogWriters.TryAdd(_logName, fileWriter);
    }

    public override string AddExceptionMessageToLog(Exception prmException, string prmMetaData)
    {
      // The override delegates to the three-argument overload and always passes true for the
      // HTTP-context flag.
      return AddExceptionMessageToLog(prmException, prmMetaData, true);
    }

    public string AddExceptionMessageToLog(Exception prmException, string prmMetaData, bool prmUseHttpContext)
    {
      string errID = "";
      clsHelper_LogMessage oLog = CreateExceptionMessage(prmException, prmMetaData, out errID);

      string sMessageForClient;
      try
      {
        // The returned text carries only the error ID, for example System error: 'abc', so a
        // caller can show it to a client while the full exception details go to the log.
        sMessageForClient = string.Format("System error: '{0}'", errID);
      }
      catch (Exception)
      {
        sMessageForClient = "Exception_ErrorOccurredDuringTheServerProcess";
      }

      oLog.Fields.TryAdd((int)eLogFieldType.Message, sMessageForClient); // Message
      AddToLog(_logName, oLog);

      return sMessageForClient;
    }

    public void AddInfoMessageToLog(string prmMsg)
    {
      clsHelper_LogMessage oLog = CreateInfoMessage(prmMsg);
      AddToLog(_logName, oLog);
    }

    public void AddFullLogDetailsModeInfoMassageToLog(string prmMsg)
    {
      // Logged as a plain info message; no separate detail mode is checked here.
      AddInfoMessageToLog(prmMsg);
    }

    public void AddPerformanceMessageToLog()
    {
      clsHelper_LogMessage oLog = CreatePerformanceMessage();
      AddToLog(_logName, oLog);
    }

    public void AddOperationMessageToLog()
    {
      clsHelper_LogMessage oLog = CreateOperationMessage();
      AddToLog(_logName, oLog);
    }
  }
}
