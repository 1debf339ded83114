/*
 * Defines the HistoryTable row that records each alarm's lifetime, and its connector. A row is
 * built from an active alarm: the stored Time is when the row is created, ControllerAlarmTime is
 * parsed from the alarm's time string, and two integer flags record whether the operator or the
 * controller disabled it. ControllerID comes from the house's universal ID. The connector trims
 * the table and runs reader queries for DbActiveAlarmsExtended.
 */
using System;
using System.Runtime.Serialization;
using CommunicatorIICommon;
using SQLite;

namespace CommunicatorII
{
    [DataContract]
    public class HistoryTable : RESTable<HistoryTable>
    {
        /// <summary>
        /// Chooses which of the two flags below the constructor sets to 1; NotDisabled leaves both
        /// at 0.
        /// </summary>
        public enum DisabledMode
        {
            NotDisabled = 0,
            DisabledByOperator = 1,
            DisabledByController = 2,
        }
        /// <summary>Alarms the service makes itself, that no controller sends.</summary>
        public enum TypeOfAlarm
        {
            ChmodAlarm = 196,
            CounterRequestSnapshot = 197,
        }
        [NotNull]
        [PrimaryKey, Unique]
        [AutoIncrement]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [NotNull]
        [DataMember(Order = 1)]
        public int HouseId { get; set; }


        [NotNull]
        [DataMember(Order = 2)]
        public int Type { get; set; }


        [DataMember(Order = 3)]
        [NotNull]
        public int Attribute { get; set; }

        [DataMember(Order = 4)]
        [NotNull]
        public DateTime Time { get; set; }

        [DataMember(Order = 5)]

        public int DisabledByController { get; set; }

        [DataMember(Order = 6)]
        public int DisabledByOperator { get; set; }

        [DataMember(Order = 7)]
        [NotNull]
        public string DisabledInTime { get; set; }

        [DataMember(Order = 8)]
        public int ControllerID { get; set; }

        [DataMember(Order = 9)]
        public string TextAlarm { get; set; }
               

        [DataMember(Order = 10)]
        public DateTime ControllerAlarmTime { get; set; }

        public HistoryTable()
        {
            ID = int.MinValue;
        }

        /// <summary>
        /// When the house has no universal ID, the constructor returns early and ControllerID stays
        /// 0; a later caller may overwrite it, as the power alarm and DisableAlarm paths do.
        /// </summary>
        public HistoryTable(ActiveAlarmsTable record, DisabledMode mode)
        {
            ID = int.MinValue;
            TextAlarm = string.Empty;
            HouseId = record.HouseId;
            Type = record.TypeId;
            Attribute = record.Attribute;
            DisabledByOperator = DisabledByController = 0;
            if (mode == DisabledMode.DisabledByController)
            {
                DisabledByController = 1;
            }
            if (mode == DisabledMode.DisabledByOperator)
            {
                DisabledByOperator = 1;
            }

           
            
           
            DisabledInTime = string.Empty;
            try
            {
                // Parsed with Convert.ToDateTime, so the format must suit the current culture; a
                // failure sets both times to now and logs the text that failed.
                ControllerAlarmTime = Convert.ToDateTime(record.Time);
                Time = DateTime.Now;
            }
            catch (Exception e)
            {
                Time = DateTime.Now;
                ControllerAlarmTime = DateTime.Now;
                ErrorHandler.ErrorMessage("Error converting alarm time to DateTime tried to convert " + record.Time + " " + e.ToString());
            }
            var houses = ObjectFactory.CreateType<DbHouses>();
            string universalId = DbHouseStaticMethods.GetUniversalId(houses, record.HouseId); 
            try
            {
                if (string.IsNullOrEmpty(universalId))
                {
                    return ;
                }
              
                // A dotted ID such as "12.3" is resolved through the room lookup before parsing,
                // while "12" is parsed straight to 12.
                if (universalId.Contains("."))
                {
                    string idForRoom = DbHouseStaticMethods.GetUniversalIdForRoom(houses, record.HouseId);
                    ControllerID = int.Parse(idForRoom);
                }
                else
                {
                    ControllerID = int.Parse(universalId);                   
                }
            }
            catch (Exception e)
            {
                ErrorHandler.ErrorMessage("Error converting to Controller ID Got exception " + e.ToString());
                // Any parse failure stores int.MinValue as the controller.
                ControllerID = int.MinValue;               
            }
        }
    }

    /// <summary>
    /// used to querry db for general history info.
    /// </summary>
    public class DbHistory : DbConnector<HistoryTable>
    {       
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromSeconds(2);

        /// <summary>
        /// can cause preformance issues.
        /// </summary>
        public void LeaveLastThousandRows()
        {
            try
            {
                const string query = "delete from HistoryTable where ID not in (select top {0} ID from HistoryTable order by Time desc)";
                string rqst = string.Format(query, 1000);
                ExecuteCommand(rqst);
                ErrorHandler.DebugMessage("Leave last " + 1000 + " rows in History table");
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
                ErrorHandler.ErrorMessage("Error deleting rows from historyTable");
            }
        }

        /// <summary>
        /// Fills the caller's array from the reader and returns the connector's result;
        /// DisableAlarm reads three columns of one row this way.
        /// </summary>
        public bool GetDataFromTable(string CommandText, object[] array)
        {
            return ExecuteCommandDataReader(CommandText, array);
        }
    }
}
