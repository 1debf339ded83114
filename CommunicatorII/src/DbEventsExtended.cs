using CommunicatorIICommon;
using System;

namespace CommunicatorII
{
    //This class extends CommunicatorIICommon.DbEvents class.
    //the class add functions that are based on the Events table and 
    //are only working in CommunicatorII application
    public class DbEventsExtended : DbEvents
    {
        /// <summary>
        /// get the controller ID of controller where the alarm happened
        /// </summary>
        /// <param name="HouseID"></param>
        /// <returns></returns>
        public int GetControllerIDFromHouseID(int HouseID)
        {
            var dbHouses = ObjectFactory.CreateType<DbHouses>();
            return DbHouseStaticMethods.GetControllerID(dbHouses, HouseID);
        }

        /// <summary>
        /// Adds a record to the Events DataTable indicating that a new active alarm was added to the corresponding database.
        /// </summary>
        /// <param name="newActiveAlarm">The active alarm that was added to the ActiveAlarms DataTable.</param>
        public void AddActiveAlarm(ActiveAlarmsTable newActiveAlarm)
        {
            string logMessage = string.Format("Added new active alarm of type {1} with attribute {2} from house {0}", 
                GetControllerIDFromHouseID(newActiveAlarm.HouseId), newActiveAlarm.TypeId, newActiveAlarm.Attribute);
            AddToTable(logMessage);
        }

        /// <summary>
        /// Adds a record to the Events DataTable indicating that a our alarm was removed to the corresponding database.
        /// </summary>
        /// <param name="newActiveAlarm">The active alarm that was added to the ActiveAlarms DataTable.</param>
        public void RemoveActiveAlarm(ActiveAlarmsTable newActiveAlarm)
        {
            string logMessage = string.Format("Removed new active alarm of type {1} with attribute {2} from house {0}", 
                GetControllerIDFromHouseID(newActiveAlarm.HouseId), newActiveAlarm.TypeId, newActiveAlarm.Attribute);
            AddToTable(logMessage);
        }

        public void RemoveDisabledType(DisabledTypesTable alarmType)
        { 
            string logMessage = string.Format("Removed disabled alarm type {0} with from time {1}  to time {2} due to time period obsolescence", alarmType.TypeId, alarmType.StartTime, alarmType.EndTime);
            AddToTable(logMessage);
        }

        public void AddActiveStatus(ActiveStatusesTable newStatus)
        {
            string logMessage = string.Format("Added new active status record of type {0} from house {1}", newStatus.Type, GetControllerIDFromHouseID(newStatus.HouseId));
            AddToTable(logMessage);
        }

        public void RemoveActiveStatus(ActiveStatusesTable newStatus)
        {
            string logMessage = string.Format("Removed new active status record of type {0} from house {1}", newStatus.Type, GetControllerIDFromHouseID(newStatus.HouseId));
            AddToTable(logMessage);
        }

        public void LeaveLastThousandRows()
        {
            try
            {
                String command = "delete from EventsTable where ID not in (select top 1000 ID from EventsTable order by Time desc)";
                this.ExecuteCommand(command);
                ErrorHandler.DebugMessage("Leave last 1000 rows in EventsTable table");
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
                ErrorHandler.ErrorMessage("Error deleting rows from EventsTable");
            }
        }
    }
}
