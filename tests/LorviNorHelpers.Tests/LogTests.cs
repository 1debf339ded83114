using System;
using System.Collections.Concurrent;
using System.Data;
using System.IO;
using System.Linq;
using LorviNor.Helpers.Logger;
using Xunit;

namespace LorviNorHelpers.Tests
{
    public class LogTests
    {
        /// <summary>A logger as the updater's web site defines one: a single file log.</summary>
        private class clsFileLog : clsHelperMngBase_Log
        {
            private readonly string _fileName;

            public clsFileLog(string prmFileName)
            {
                _fileName = prmFileName;
            }

            protected override void DefineComponent()
            {
                _LogTimerIntervalInSec = 60;
                _LogWriters = new ConcurrentDictionary<string, clsHelperBase_LogWriter>();
                _LogWriters.TryAdd("Log", new clsHelper_LogWriterFile<eLogFieldTypeElralixFw>(_fileName, 100L, false));
            }

            public override string AddExceptionMessageToLog(Exception prmException, string prmMetaData)
            {
                string errorCode;
                AddToLog("Log", CreateExceptionMessage(prmException, prmMetaData, out errorCode));
                return errorCode;
            }

            public void AddInfoMessageToLog(string prmMsg)
            {
                AddToLog("Log", CreateInfoMessage(prmMsg));
            }
        }

        [Fact]
        public void LoggedMessagesAreWrittenToTheFileAndImportedBack()
        {
            var folder = Path.Combine(Path.GetTempPath(), "log_" + Path.GetRandomFileName());
            var log = new clsFileLog(Path.Combine(folder, "Updater.txt"));
            log.Init();
            log.AddInfoMessageToLog("download started");
            var errorCode = log.AddExceptionMessageToLog(new InvalidOperationException("disk full"), "extracting");
            log.Flush();

            var import = new clsMngIns_ImportLog();
            import.LoadFiles(folder, "<F>", "<V>", "<L>", false, false, null, "Log", eLogView_OredrByType.LocalTimeStamp);

            var rows = import.OutDtLog.AsEnumerable().ToList();
            Assert.Equal(2, rows.Count);
            Assert.Equal("download started", rows[0]["InfoMessage"]);
            Assert.Equal("Info", rows[0]["MessageType"]);
            Assert.Equal("Error", rows[1]["MessageType"]);
            Assert.Equal(errorCode, rows[1]["ErrorCode"]);
            Assert.Contains("disk full", (string)rows[1]["ExceptionAllString"]);
            Assert.Equal("extracting", rows[1]["ExceptionMetaData"]);
            Assert.True((DateTime)rows[0]["TimeStamp"] <= (DateTime)rows[1]["TimeStamp"]);
            Assert.Equal(2, log.GetMessageTypeCounter(eMessageType.Info) + log.GetMessageTypeCounter(eMessageType.Error));
        }
    }
}
