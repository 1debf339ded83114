/*
 * Runs as a scheduled Quartz job that syncs the house table with the controllers currently
 * reported, marks unreported houses disconnected, and raises or clears lost-communication alarms
 * to match. Execute drives everything in a fixed order: refresh houses from raw controllers, mark
 * the rest disconnected, choose between one all-controllers-lost alarm and per-house alarms, clear
 * alarms for reconnected houses and disabled alarm types, then set the controller LED. The helper
 * methods share the house, active-alarm and disabled-alarm collections held in fields, so each
 * relies on Execute having recreated or refilled them earlier in the same cycle. Any exception is
 * caught and logged, and the rest of that cycle is skipped.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Bootstrapper;
using CommunicatorIICommon;
using Quartz;
  
namespace CommunicatorII
{
    public class ControllerJob : IJob
    {
        /// <summary>
        /// Type 173 is raised once per disconnected house; type 172 is raised once when all
        /// controllers are lost.
        /// </summary>
        private int m_nAlarmTypeControllerDisconnected = 173;
        private int m_nAlarmTypeALLControllerDisconnected = 172;
        private DbHouses _houses = ObjectFactory.CreateType<DbHouses>();
        private DbActiveAlarmsExtended _DbActiveAlarmsExtended = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
        private DbDisabledAlarmsExtended _dbDisabledAlarms = ObjectFactory.CreateType<DbDisabledAlarmsExtended>();
        private RawControllers _rawControllers;
        /// <summary>
        /// Captured once when the instance is built, so the stamps written by UpdateHouses and
        /// UpdateRooms and the comparison in RemoveOldHouses all use this same value.
        /// </summary>
        private readonly DateTime LocalNow = DateTime.Now;

        /// <summary>
        /// Raises a per-house lost alarm for every house whose status is disconnected; Execute
        /// calls it only when not every controller is lost.
        /// </summary>
        private void GenerateControllerDisconnectedAlarmIfNeeded(DbHouses houses)
        {
            foreach (HousesTable house in houses)
            {
                if (house.Status == (int)HouseStatuses.isDisconnected)
                    CreateHouseLostAlarm(house);
            }
        }

        /// <remarks>
        /// CreateALLHousesLostAlarm
        /// </remarks>
        private void CreateALLHousesLostAlarm()
        {
            // If a disabled-alarm entry suits type 172, the alarm is not raised at all.
            if (_dbDisabledAlarms.ContainsSuitable(m_nAlarmTypeALLControllerDisconnected)) {
                ErrorHandler.DebugMessage("Found out that need to create alarm CreateALLHousesLostAlarm but this alarm in disabled alarms so do not insert the alarm");
                return;
            }
            
            // Attribute 0 because this alarm belongs to no single controller.
            var audRaw = new RawAlarmRecord(m_nAlarmTypeALLControllerDisconnected, 0);
            var audProscessed = new ProcessedAlarmRecord(audRaw);
            _DbActiveAlarmsExtended.InsertOrUpdateRawAlarm(audProscessed);
        }

        /// <remarks>
        /// CreateHouseLostAlarm
        /// </remarks>
        private void CreateHouseLostAlarm(HousesTable house)
        {
            if (_dbDisabledAlarms.ContainsSuitable(m_nAlarmTypeControllerDisconnected)) {
                ErrorHandler.DebugMessage(
                    "Need to create lost com alarm to house" + house.Name +
                    " But House lost is in disabled alarms so do not insert the alarm");
                return;
            }
            ErrorHandler.DebugMessage("Controller Job Create house lost com alarm");

            // The controller id becomes the alarm attribute, which
            // DeleteAlarmOfTypeControllerDisconnectedAndReconnecognizedAgain later matches to
            // clear the alarm for that controller.
            var audRaw = new RawAlarmRecord(m_nAlarmTypeControllerDisconnected,
                house.ControllerID);
            var audProscessed = new ProcessedAlarmRecord(house, audRaw);
            _DbActiveAlarmsExtended.InsertOrUpdateRawAlarm(audProscessed);
        }

        /// <summary>
        /// A house whose LastChangeTime string equals this run's LocalNow string is skipped. Every
        /// other house that is not already disconnected is cloned, marked disconnected, stamped
        /// with LocalNow, and written back over the old row. The test compares strings, so it
        /// depends on both sides using the same LocalNow.ToString() format.
        /// </summary>
        private void RemoveOldHouses()
        {
            foreach (HousesTable oldHouse in _houses)
            {
                if (oldHouse.Status != (int)HouseStatuses.isDisconnected)
                {
                    if (oldHouse.LastChangeTime == this.LocalNow.ToString())
                        continue;
                    var newHouse = (HousesTable)oldHouse.Clone();
                    newHouse.Status = (int)HouseStatuses.isDisconnected;
                    newHouse.LastChangeTime = this.LocalNow.ToString();
                    _houses.Update(newHouse, oldHouse);
                }
            }
        }

        private bool CheckIfAllTheControllersHaveBeenDisconnected()
        {
            // Stays true only when there is more than one house and none of them is connected.
            bool result = true;

            // With one house or none, the result is false, so such a setup never takes the
            // all-lost path and relies on per-house alarms alone.
            if (_houses.GetNumberOfItems() > 1)
            {
                foreach (HousesTable houseRecord in _houses)
                {
                    if (houseRecord.Status == (int)HouseStatuses.isConnected)
                    {
                        result = false;
                        // Finding any connected house also clears a standing all-lost alarm
                        // immediately.
                        DeleteAlarmAllControllersAreDisconnected();
                        break;
                    }
                }
            }
            else
            {
                result = false;
            }


            return result;
        }

        /// <summary>
        /// Clears by calling DisableAlarm in operator mode on every active alarm of type 172.
        /// </summary>
        private void DeleteAlarmAllControllersAreDisconnected()
        {
            foreach (ActiveAlarmsTable alarm in _DbActiveAlarmsExtended)
            {
                if (alarm.TypeId == m_nAlarmTypeALLControllerDisconnected)
                {
                    _DbActiveAlarmsExtended.DisableAlarm(alarm, HistoryTable.DisabledMode.DisabledByOperator);
                }
            }
        }

        /// <summary>
        /// Used right after the all-lost alarm is raised, so that single alarm replaces the
        /// per-house alarms.
        /// </summary>
        private void DeleteAlarmOfTypeControllerDisconnected()
        {
            foreach (ActiveAlarmsTable alarm in _DbActiveAlarmsExtended)
            {
                if (alarm.TypeId == m_nAlarmTypeControllerDisconnected)
                {
                    _DbActiveAlarmsExtended.DisableAlarm(alarm, HistoryTable.DisabledMode.DisabledByOperator);
                }
            }
        }

        private void DeleteAlarmOfTypeControllerDisconnectedAndReconnecognizedAgain(int nControllerDeviceNumber)
        {
            foreach (ActiveAlarmsTable alarm in _DbActiveAlarmsExtended)
            {
                // Matches on both type 173 and the controller number held in Attribute, so only
                // that controller's alarm is disabled.
                if (alarm.TypeId == m_nAlarmTypeControllerDisconnected && alarm.Attribute == nControllerDeviceNumber)
                {
                    _DbActiveAlarmsExtended.DisableAlarm(alarm, HistoryTable.DisabledMode.DisabledByOperator);
                }
            }
        }

        /// <summary>
        /// UC
        /// </summary>
        private void DeleteAlarmsWhenControllerIsReconnected()
        {
            // Refill picks up alarms inserted earlier in this cycle before they are matched
            // against the refreshed houses.
            _DbActiveAlarmsExtended.Refill();
            foreach (ActiveAlarmsTable alarm in _DbActiveAlarmsExtended)
            {
                if (alarm.TypeId == m_nAlarmTypeControllerDisconnected)
                {
                    foreach (HousesTable myTable in _houses)
                    {
                        // Here type-173 alarms are matched to houses by HouseId rather than by the
                        // controller attribute.
                        if (myTable.ID == alarm.HouseId && myTable.Status == (int)HouseStatuses.isConnected)
                            _DbActiveAlarmsExtended.DisableAlarm(alarm, HistoryTable.DisabledMode.DisabledByOperator);
                    }
                }
            }
        }

        /// <summary>
        /// UC
        /// </summary>
        private void UpdateHouses()
        {
            foreach (RawController rawController in _rawControllers)
            {
                // A controller that cLastDataSentToPowerBoard does not report as existing is
                // logged and skipped, so it never produces a house row.
                if (cLastDataSentToPowerBoard.Instance.bIsControllerExist(rawController.ID) == false)
                {
                    ErrorHandler.DebugMessage("Received controller number " + rawController.ID + 
                                " But this controller is not searched by the user");
                    continue;
                }
                
                var newHouse = new HousesTable(rawController, this.LocalNow);
                // A parent house also gets one row per room, built from that house's room list.
                if (newHouse.IsParent())
                    UpdateRooms(newHouse);

                _houses.InsertOrUpdate(newHouse);
            }
        }

        private void UpdateRooms(HousesTable house)
        {
            foreach (RawController room in new RawControllers(house))
            {
                var newHouse = new HousesTable(house, room, this.LocalNow);
                _houses.InsertOrUpdate(newHouse);
            }
        }

        public void Execute(IJobExecutionContext context)
        {
            ErrorHandler.DebugMessage("Controller Job");

            try {
                // Both collections are recreated every cycle so they reflect the current database
                // and controller state.
                _houses = ObjectFactory.CreateType<DbHouses>();
                _rawControllers = ObjectFactory.CreateType<RawControllers>();

                UpdateHouses();

                // Refill so RemoveOldHouses sees the rows that were just inserted or updated.
                _houses.Refill();
                RemoveOldHouses();

                // Disabled alarms are reloaded before any alarm creation consults them.
                _dbDisabledAlarms = ObjectFactory.CreateType<DbDisabledAlarmsExtended>();
                if (CheckIfAllTheControllersHaveBeenDisconnected()) {
                    ErrorHandler.DebugMessage("Controller Job Need to Create All houses lost com Alarm");

                    // Debounce: starting from zero, the first four all-disconnected cycles only
                    // increment the counter (0→1 … 3→4). The fifth cycle finds 4, which is not
                    // below 4, so it raises the all-lost alarm and disables the per-house alarms.
                    const int Fixer = 4;
                    if (LostCommManagment.Instance.GetCounter() < Fixer) {
                        LostCommManagment.Instance.IncreaseCounter();
                    } else {
                        ErrorHandler.DebugMessage("Controller Job Create All houses lost com Alarm");
                        CreateALLHousesLostAlarm();
                        DeleteAlarmOfTypeControllerDisconnected();
                    }
                } else {
                    // Any connected controller resets the counter, so the all-lost alarm needs
                    // consecutive all-disconnected cycles.
                    LostCommManagment.Instance.SetCounterToZero();

                    DeleteAlarmAllControllersAreDisconnected();
                    ErrorHandler.DebugMessage("Controller Job Create alarm GenerateControllerDisconnectedAlarmIfNeeded");
                    GenerateControllerDisconnectedAlarmIfNeeded(_houses);
                }

                // Refill again because RemoveOldHouses and the alarm steps above ran against the
                // earlier snapshot.
                _houses.Refill();
                DeleteAlarmsWhenControllerIsReconnected();
                // Runs after all alarm creation, so an alarm raised this cycle for a disabled type
                // is disabled as well.
                RemoveDisabledActiveAlarms();

                bool bIfAnyControllerConnected = false;

                //iteriere für alle.
                for (int i = 1; i < cLastDataSentToPowerBoard.Instance.GetArrayOfControllersSize(); i++) {
                    if (cLastDataSentToPowerBoard.Instance.bIsControllerExist(i)) {
                        HousesTable house = DbHouseStaticMethods.GetHouseByControllerID(_houses, i);
                        // Each connected controller clears its own type-173 alarm and sends the
                        // green LED command, so the command can be sent several times in one
                        // cycle.
                        if (house != null && house.Status == (int)HouseStatuses.isConnected) //RE-connected!!!
                        {

                            DeleteAlarmOfTypeControllerDisconnectedAndReconnecognizedAgain(i);
                            ErrorHandler.DebugMessage("Leds Controller job found connected controller set led value to green ");
                            ServerCommunicateWithPowerBoard.Instance.LedsControll(
                                MyResources.LedsCommand.enLedGreen,
                                MyResources.LedsValue.enLedOnControllesConnected);
                            bIfAnyControllerConnected = true;
                        }
                    }
                }
                // Red is sent only when no existing controller has a connected house.
                if (bIfAnyControllerConnected == false) {
                    ErrorHandler.DebugMessage("Leds Controller job Set controller led to red and  ");
                    ServerCommunicateWithPowerBoard.Instance.LedsControll(
                        MyResources.LedsCommand.enLedRed,
                        MyResources.LedsValue.enLedOnControllesConnected);

                }
            } catch (Exception ex) {
                ErrorHandler.ErrorMessage("Controller Job one cycle failed. " + ex);
            }
        }

        /// <summary>
        /// Loads its own fresh active-alarm collection and disables in controller mode, unlike the
        /// other clearing methods, which use operator mode.
        /// </summary>
        private void RemoveDisabledActiveAlarms()
        {
            var dbActiveAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
            foreach (ActiveAlarmsTable alarm in dbActiveAlarms)
            {
                if (_dbDisabledAlarms.ContainsSuitable(alarm.TypeId))
                {
                    dbActiveAlarms.DisableAlarm(alarm, HistoryTable.DisabledMode.DisabledByController);
                    ErrorHandler.DebugMessage("Delete alarm from active alarms alarm id " + alarm.TypeId);
                }
            }
        }

        // force Destructor to perform cleanup
        ~ControllerJob()
        {
            _houses = null;
            _DbActiveAlarmsExtended = null;
            _rawControllers = null;
        }
    }
}
