/*
 * Trims the alarm history and event tables when either grows beyond 1000 rows, first copying the
 * Alarms database file to a timestamped backup. Execute creates fresh table objects on each run
 * and only trims after SaveDBFile succeeds, because a failed copy is logged and rethrown, which
 * skips the trimming.
 */
using CommunicatorIICommon;
using Quartz;
using System;
using System.IO;
using System.Linq;

namespace CommunicatorII
{
    public class ClearDbJob : IJob
    {
        private DbHistory _history;

        private DbEventsExtended _Events;

        /// <summary>
        /// Copies the database into a DataBaseBackUp folder beside it, creating the folder when
        /// needed; the millisecond timestamp keeps backup names distinct.
        /// </summary>
        private void SaveDBFile()
        {
            try
            {
                var filename = "Alarms.sdf";
                var newfilename = "Alarms" + DateTime.Now.ToString("yyyyMMddHHmmssfff") + ".sdf";
                var Filesource = AlarmsSqlCompactConnection.DataSource;

                var DBfolder = Path.Combine(Path.GetDirectoryName(Filesource), "DataBaseBackUp");
                var FileDest = Path.Combine(DBfolder, newfilename);
                if ( !Directory.Exists(DBfolder) )
                    Directory.CreateDirectory(DBfolder);
                File.Copy(Filesource, FileDest);
                

                
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
                throw;
            }
        }
        public void Execute(IJobExecutionContext context)
        {
            try
            {
                    ErrorHandler.DebugMessage("Clear DB Job one cycle.");
                               
                    _history = ObjectFactory.CreateType<DbHistory>();
                    _Events =  ObjectFactory.CreateType<DbEventsExtended>();
                // When history is over the limit, events are checked as well, so one backup covers
                // both trims.
                if (_history.Count() > 1000)
                {
                    SaveDBFile();

                    _history.LeaveLastThousandRows();
                    if (_Events.Count() > 1000)
                    {
                        _Events.LeaveLastThousandRows();
                    }
                    

                }
                else if (_Events.Count() > 1000)
                {
                    SaveDBFile();
                    _Events.LeaveLastThousandRows();
                }
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
        }
    }
}
