/*
 * Defines the ActiveAlarmsTable row of currently raised alarms, mapped to the database through
 * SQLite attributes and serialized through DataContract members. Rows are built from a processed
 * alarm record or a processed power alarm record, which both copy the same four fields. Clone
 * makes a copy that carries everything except the ID.
 */
using System.Runtime.Serialization;
using CommunicatorIICommon;
using SQLite;

namespace CommunicatorII
{
    [DataContract]
    public class ActiveAlarmsTable : RESTable<ActiveAlarmsTable>, System.ICloneable
    {
        /// <summary>
        /// The row's key, assigned explicitly because it has no AutoIncrement attribute; an alarm
        /// is matched elsewhere by HouseId, TypeId and Attribute rather than by this ID.
        /// </summary>
        [NotNull]
        [PrimaryKey]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        public int HouseId { get; set; }

        [DataMember(Order = 2)]
        public int TypeId { get; set; }

        [DataMember(Order = 3)]
        public int Attribute { get; set; }

        /// <summary>
        /// Kept as the alarm time string the record came with; HistoryTable later parses it into a
        /// DateTime.
        /// </summary>
        [DataMember(Order = 4)]
        public string Time { get; set; } = string.Empty;

        public ActiveAlarmsTable()
        {
        }

        public ActiveAlarmsTable(ProcessedAlarmRecord record)
        {
            HouseId = record.HouseId;
            // The record's Type field lands in TypeId, the name the alarm tables match on.
            TypeId = record.Type;
            Time = record.Time;
            Attribute = record.Attribute;
        }

        public ActiveAlarmsTable(ProcessedPowerAlarmRecord record)
        {
            HouseId = record.HouseId;
            TypeId = record.Type;
            Time = record.Time;
            Attribute = record.Attribute;
        }

        /// <summary>
        /// Copies the alarm fields but not the key: ID becomes int.MinValue, the same value the
        /// other row classes here give an unsaved row.
        /// </summary>
        public object Clone()
        {
            return new ActiveAlarmsTable
            {
                ID = int.MinValue,
                HouseId = HouseId,
                TypeId = TypeId,
                Time = Time,
                Attribute = Attribute
            };
        }

        /// <summary>
        /// Single-line dump of every column, used for log output.
        /// </summary>
        public override string ToString()
        {
            return " ID = " + ID +
                   " HouseId = " + HouseId +
                   " TypeId = " + TypeId +
                   " Attribute = " + Attribute +
                   " Time = " + Time;
        }

    }
}
