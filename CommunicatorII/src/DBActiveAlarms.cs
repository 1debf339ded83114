/*
 * Keeps the ActiveAlarms table in step with incoming alarms and moves alarms into HistoryTable
 * when they are disabled. An alarm is identified by HouseId, TypeId and Attribute; the base class
 * deletes by those three columns, and the extended class finds, inserts or updates rows through
 * the inherited connector. Only the first report of an alarm is copied into history and sets the
 * shared new-alarm flag; later reports only update the active row. DisableAlarm closes the
 * matching open history row and then deletes the active row.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Collections;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>
    /// used to get/insert/modify/delete alarms from ActiveAlarms in db.
    /// </summary>
    public class DbActiveAlarms : DbConnector<ActiveAlarmsTable>
    {
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromMinutes(0);

        public override void Remove(ActiveAlarmsTable record)
        {
            // Deletes every row sharing the record's HouseId, TypeId and Attribute, joined with
            // AND, so the ID column plays no part in the match.
            string txtSqlQuery = " DELETE  FROM " + TableName + " WHERE ";
            txtSqlQuery += PrepareWhereClause(record, " AND ", new List<string>(new[] { "HouseId", "TypeId", "Attribute" }));
            txtSqlQuery += ";";
            try
            {
                int rows = ExecuteCommand(txtSqlQuery);
                ErrorHandler.DebugMessage("Remove Rows Affected: " + rows + " Type: " + record.GetType());
                ErrorHandler.DebugRareMessage("Remove txtSqlQuery: " + txtSqlQuery);
            }
            catch (Exception ex)
            {
                // Wraps any failure with the method name and the exact SQL so the log shows which
                // statement failed.
                throw new Exception(MethodBase.GetCurrentMethod().FullName() + Environment.NewLine + txtSqlQuery, ex);
            }
        }
    }

    /// <summary>
    /// extended db activeAlarms
    /// </summary>
    public class DbActiveAlarmsExtended : DbActiveAlarms
    {
        public enum InsertResult
        {
            AlreadyExist = 0,
            NewOne = 1,
        }

        private readonly DbHistory _history;

        public DbActiveAlarmsExtended()
        {
            _history = ObjectFactory.CreateType<DbHistory>();
        }

        /// <summary>
        /// used to insert raw alarm into ActiveAlarms table.
        /// </summary>
        /// <param name="rawAlarm">raw alarm to insert</param>
        /// <returns>already exist or newly inserted info</returns>
        public InsertResult InsertOrUpdateRawAlarm(ProcessedAlarmRecord rawAlarm)
        {
            // AlreadyExist means the alarm was only refreshed; NewOne means it was inserted and
            // written to history.
            InsertResult result = InsertResult.AlreadyExist;

            // Looks up by house, type and attribute, so the same type in another house counts as a
            // different alarm.
            var activeAlarmsRecord = Find(rawAlarm);
            var stranstedAlarm = new ActiveAlarmsTable(rawAlarm);
            if (null != activeAlarmsRecord)
            {
                // already exist need to update it
                Update(stranstedAlarm, activeAlarmsRecord);
                result = InsertResult.AlreadyExist;
            }
            else
            {


                // not exist need to insert it
                Insert(stranstedAlarm); // Insert alarm acive alarm.
                // And insert to history.
                var historyAlarm = new HistoryTable(stranstedAlarm, HistoryTable.DisabledMode.NotDisabled);
                _history.Insert(historyAlarm);
                result = InsertResult.NewOne;
                // Raises the shared flag telling the counter that a new alarm has arrived; nothing
                // here clears it.
                Ccounter.Instance.m_bIsNewAlarmAdded = true;
            }
            return result;
        }

        public InsertResult InsertOrUpdateRawPowerAlarm(ProcessedPowerAlarmRecord rawAlarm)
        {
            var result = InsertResult.AlreadyExist;

            // Unlike the regular alarm path, this lookup matches on type alone, so a power alarm
            // refreshes any active row of the same type whatever its house or attribute.
            var activeAlarmsRecord = Find(rawAlarm);
            var stranstedAlarm = new ActiveAlarmsTable(rawAlarm);
            if (null != activeAlarmsRecord)
            {
                // already exist need to update it
                Update(stranstedAlarm, activeAlarmsRecord);
                result = InsertResult.AlreadyExist;
            }
            else
            {
                // not exist need to insert it
                Insert(stranstedAlarm); // Insert alarm acive alarm.
                // And insert to history.
                var historyAlarm = new HistoryTable(stranstedAlarm, HistoryTable.DisabledMode.NotDisabled);
                // A power alarm with house 0 is logged against controller 1 rather than the
                // controller the HistoryTable constructor derived from the house.
                if (stranstedAlarm.HouseId == 0)
                    historyAlarm.ControllerID = 1;
                _history.Insert(historyAlarm);
                result = InsertResult.NewOne;
                Ccounter.Instance.m_bIsNewAlarmAdded = true;
            }
            return result;
        }

        /// <summary>
        /// Moves activeAlarm to History file and removes it from ActiveAlarms
        /// </summary>
        /// <param name="alarm"></param>
        /// <param name="mode"></param>
        public void DisableAlarm(ActiveAlarmsTable alarm, HistoryTable.DisabledMode mode)
        {
            // Matched by house, type and attribute; a missing alarm is logged and nothing is
            // written or deleted.
            if (null == Find(alarm))
            {
                ErrorHandler.ErrorMessage("Try to remove alarm that does not exist" + alarm.TypeId);
                return;
            }

            // Both copies start with the same fields and the disable flags set from mode; inputH
            // is then turned into the still-open row to match and opertorH holds the values
            // written over it.
            var inputH = new HistoryTable(alarm, mode);
            var opertorH = new HistoryTable(alarm, mode);

            // House 0 alarms with type below 999 go to controller 1, except types 172, 173 and
            // 195. For example type 50 in house 0 gets 1, while type 173 in house 0 keeps what the
            // constructor set.
            if (alarm.TypeId < 999 && alarm.HouseId == 0 && alarm.TypeId != 173 && alarm.TypeId != 172 && alarm.TypeId != 195)
            {
                inputH.ControllerID = 1;
                opertorH.ControllerID = 1;
            }
            //my only option to go to db and check whether the alarm disabled by controller.
            const string query = "select ID,Time, ControllerAlarmTime from HistoryTable where HouseId={0} and Type = {1} and Attribute = {2} and DisabledByController=0 and DisabledByOperator=0 ";
            string rqst = string.Format(query, alarm.HouseId, alarm.TypeId, alarm.Attribute);
            var array = new object[3];
            // The reader fills the array with the ID, Time and ControllerAlarmTime of a history
            // row for this alarm that neither side has disabled yet; without an integer ID the
            // history is left alone.
            if (_history.GetDataFromTable(rqst, array) && array[0] is int)
            {

                opertorH.ID = inputH.ID = (int)array[0];
                // Both times must come back as DateTime, otherwise the history update is skipped
                // while the active row is still removed below.
                if (array[1] is DateTime && array[2] is DateTime)
                {
                    inputH.Time = (DateTime)array[1];
                    inputH.ControllerAlarmTime = (DateTime)array[2];
                    opertorH.DisabledInTime = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss");
                    opertorH.Time = inputH.Time;
                    opertorH.ControllerAlarmTime = inputH.ControllerAlarmTime;
                    // The constructor set the mode flags on inputH too; they are reset so it
                    // describes the open row (both flags 0) that the update replaces.
                    inputH.DisabledByController = 0;
                    inputH.DisabledByOperator = 0;
                    _history.Update(opertorH, inputH);
                }
            }
            // Runs whether or not the history row was found and updated.
            Remove(alarm);
        }

        /// <summary>
        /// get all active alarms for house.
        /// </summary>
        /// <param name="house">house which we want to find all active alarms to fill.</param>
        /// <returns>an enumerator over house alarm records.</returns>
        public IEnumerable<ActiveAlarmsTable> GetAlarmsForHouse(HousesTable house)
        {
            // A null house gives an empty list rather than every alarm.
            if (null == house)
            {
                return new List<ActiveAlarmsTable>();
            }

            // The filter runs lazily, each time the result is enumerated.
            return this.Where(one => one.HouseId == house.ID);
        }

        private ActiveAlarmsTable Find(ProcessedAlarmRecord rawAlarmRecord)
        {
            if (null == rawAlarmRecord)
            {
                return null;
            }

            return this.FirstOrDefault(alarm => alarm.HouseId == rawAlarmRecord.HouseId &&
                alarm.TypeId == rawAlarmRecord.Type && alarm.Attribute == rawAlarmRecord.Attribute);
        }

        private ActiveAlarmsTable Find(ProcessedPowerAlarmRecord rawAlarmRecord)
        {
            // Copies the whole table into a list and returns the first row with the record's type,
            // or null.
            return this.ToList().Find(x => x.TypeId == rawAlarmRecord.Type);
        }

        private ActiveAlarmsTable Find(ActiveAlarmsTable activeAlarmRecord)
        {
            return this.ToList().Find(x => x.HouseId == activeAlarmRecord.HouseId &&
                x.TypeId == activeAlarmRecord.TypeId && x.Attribute == activeAlarmRecord.Attribute);
        }
    }
}
