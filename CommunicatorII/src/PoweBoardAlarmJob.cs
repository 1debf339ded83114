/*
 * Reconciles power-board alarms with the active-alarm table once per run. Execute loads the
 * disabled, active and newly parsed power alarms, drops disabled types from the new set, disables
 * active power alarms no longer reported, and writes the new ones. It then turns the alarm LED off
 * if no active alarm remains, or red otherwise. The helper methods work on the fields Execute
 * assigns, so they depend on those assignments having run first.
 */
using System;
using System.Linq;
using Quartz;
using CommunicatorIICommon;

namespace CommunicatorII
{
    public class PoweBoardAlarmJob : IJob
    {
        private RawPowerAlarmsProcessed _newPowerAlarms;
        private DbActiveAlarmsExtended _activeAlarms;
        private DbDisabledAlarmsExtended _dbDisabledAlarms;

        /// <summary>
        /// used when we want to eliminate disabled alarms
        /// </summary>
        public void RemoveNewDisabledAlarms()
        {
            // Filters the new set in place by alarm type; the active table is not changed.
            _newPowerAlarms.RemoveWhere(alarm => _dbDisabledAlarms.ContainsSuitable(alarm.Type));
        }

        /// <summary>
        /// Clear all alarms that are disabled from the new alarms
        /// </summary>
        private void RemoveDisabledActiveAlarms()
        {
            _newPowerAlarms.RemoveWhere(alarm => _dbDisabledAlarms.ContainsSuitable(alarm.Type));
        }

        private void RemoveVanishedActiveAlarms()
        {
            foreach (var activeAlarm in _activeAlarms)
            {
                // Only alarms with HouseId 0 and a type up to 999 are considered, excluding types
                // 172, 173 and 195, so generator alarms of type 1000 and above are untouched here.
                if(activeAlarm.HouseId == 0 && activeAlarm.TypeId!=172 && activeAlarm.TypeId!= 173)
                if (activeAlarm.TypeId <= 999 && activeAlarm.TypeId!=195)
                {
                    if (!_newPowerAlarms.Contains(activeAlarm))
                    {
                            ErrorHandler.DebugMessage(">>>>>>>>>>>>>>>>Found alarm not valid Any more " + activeAlarm.TypeId);
                            _activeAlarms.DisableAlarm(activeAlarm, HistoryTable.DisabledMode.DisabledByOperator);
                    }
                }
            }
        }

        public void AddNewAlarmsToActive()
        {
            foreach (var newAlarm in _newPowerAlarms)
            {
                _activeAlarms.InsertOrUpdateRawPowerAlarm(newAlarm);
            }
        }

        public void Execute(IJobExecutionContext context)
        {
            ErrorHandler.DebugMessage("Power Board Alarm Job one cycle.");

            try
            {
                _dbDisabledAlarms = ObjectFactory.CreateType<DbDisabledAlarmsExtended>();
                _activeAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
                _newPowerAlarms = ObjectFactory.CreateType<RawPowerAlarmsProcessed>();
                // now delete active alarms that are illegal 
                // - due to disabledness
                // - due to deletion from parser
                RemoveDisabledActiveAlarms();
                RemoveVanishedActiveAlarms();
                AddNewAlarmsToActive();
                // Count is taken after Refill, which itself runs after this cycle's disables and
                // inserts.
                _activeAlarms.Refill();

                if (_activeAlarms.Count() == 0)
                {
                    ErrorHandler.DebugMessage("Leds Alarm job Inform PowerManager There are No alarms in the system need to shut down the led");
                    ServerCommunicateWithPowerBoard.Instance.LedsControll(MyResources.LedsCommand.enLedOff, MyResources.LedsValue.enLedOnAlarm);
                }
                else
                {
                    ErrorHandler.DebugMessage("Leds Alarm job Inform PowerManager There are alarms in the system set led to red");
                    ServerCommunicateWithPowerBoard.Instance.LedsControll(MyResources.LedsCommand.enLedRed, MyResources.LedsValue.enLedOnAlarm);
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.ErrorMessage("Power Board Alarm Job one cycle failed. " + ex.ToString());
            }
        }
    }
}
