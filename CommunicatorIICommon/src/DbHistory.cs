/*
 * Defines the serializable alarm-history row and its connector. The second constructor snapshots
 * an ActiveAlarmsTable record when it is disabled, turns the DisabledMode into two 0/1 flag
 * columns and stamps the disable time.
 */
using System;
using System.Globalization;
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorIICommon
{
    [DataContract]
    public class HistoryTable : RESTable<HistoryTable>
    {
        /// <summary>
        /// Stored as two int flags rather than one column; NotDisabled leaves both at 0.
        /// </summary>
        public enum DisabledMode
        {
            NotDisabled = 0,
            DisabledByOperator,
            DisabledByController
        }

        [DataMemberAttribute(Order = 0)]
        [NotNull, PrimaryKey, AutoIncrement, Unique]
        public int ID { get; set; }
        [DataMemberAttribute(Order = 1), NotNull]
        public int HouseId { get; set; }
        [DataMemberAttribute(Order = 2), NotNull]
        public int Type { get; set; }
        [NotNull, DataMemberAttribute(Order = 3)]
        public int Attribute { get; set; }
        [NotNull, DataMemberAttribute(Order = 4)]
        public string Time { get; set; }
        [DataMemberAttribute(Order = 5)]
        public int DisabledByController { get; set; }
        [DataMemberAttribute(Order = 6)]
        public int DisabledByOperator { get; set; }
        [NotNull,DataMemberAttribute(Order = 7)]
        public string DisabledInTime { get; set; }

        public HistoryTable()
        {
            ID = DummyId;
        }

        public HistoryTable(ActiveAlarmsTable record, DisabledMode mode)
        {
            ID = DummyId;
            HouseId = record.HouseId;
            Type = record.TypeId;
            Attribute = record.Attribute;
            // Both flags are cleared first, so at most one of them ends up as 1.
            DisabledByOperator = DisabledByController = 0;
            if (mode == DisabledMode.DisabledByController) DisabledByController = 1;
            if (mode == DisabledMode.DisabledByOperator) DisabledByOperator = 1;
            // Formatted with the current culture, so the text layout depends on the machine's
            // settings.
            DisabledInTime = DateTime.Now.ToString(CultureInfo.CurrentCulture);
            Time = record.Time;
            // Falls back to the disable time, so the NotNull Time column never gets a blank alarm
            // time.
            if (string.IsNullOrWhiteSpace(Time)) Time = DisabledInTime;
        }


    }

    public class DbHistory : DbConnector<HistoryTable>
    {

        public void DeleteHistory()
        {
            CleanTable();
        }

    }
}
