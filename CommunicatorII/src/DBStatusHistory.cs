/*
 * Defines the StatusHistoryTable row that archives a status, and its plain connector. A row is
 * built by copying an ActiveStatusesTable record's house, type, time and value and stamping the
 * moment it was archived. The ID column auto-increments, and constructors start it at
 * int.MinValue.
 */
using System;
using System.Runtime.Serialization;
using CommunicatorIICommon;
using SQLite;

namespace CommunicatorII
{
    /// <summary>
    /// used to write to history of statuses
    /// </summary>
    [DataContract]
    public class StatusHistoryTable : RESTable<StatusHistoryTable>
    {
        [NotNull]
        [PrimaryKey]
        [AutoIncrement]
        [Unique]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        [NotNull]
        public int HouseId { get; set; }

        [DataMember(Order = 3)]
        [NotNull]
        public int Type { get; set; }

        [DataMember(Order = 4)]
        [NotNull]
        public string Time { get; set; }

        [DataMember(Order = 5)]
        public string Value { get; set; }

        [DataMember(Order = 6)]
        public string DisabledInTime { get; set; }

        /// <summary>
        /// Copies the active status as it stands; DisabledInTime is the current local time,
        /// formatted by the current culture.
        /// </summary>
        public StatusHistoryTable(ActiveStatusesTable record)
        {
            HouseId = record.HouseId;
            ID = int.MinValue;
            Type = record.Type;
            Time = record.Time;
            Value = record.Value;
            // Culture-formatted, so the stored text depends on the machine's regional settings,
            // unlike the fixed day/month pattern DisableAlarm writes to HistoryTable.
            DisabledInTime = DateTime.Now.ToString(System.Globalization.CultureInfo.CurrentCulture);
        }
        public StatusHistoryTable()
        {
            ID = int.MinValue;
        }
    }

    public class DbStatusHistory : DbConnector<StatusHistoryTable>
    { }
}
