/*
 * Defines the serializable status-history row, which holds one time-stamped value per house and
 * type, plus a connector whose delete calls the inherited CleanTable.
 */
using System;
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorIICommon
{
    [DataContract]
    public class StatusHistoryTable : RESTable<StatusHistoryTable>
    {
        [DataMemberAttribute(Order = 0)]
        [NotNull, PrimaryKey, AutoIncrement, Unique]
        public int ID { get; set; }
        [DataMemberAttribute(Order = 1), NotNull]
        public int HouseId { get; set; }
        /// <summary>
        /// DataContract Order values only need to ascend, so the gap at 2 does not change member
        /// order.
        /// </summary>
        [DataMemberAttribute(Order = 3), NotNull]
        public int Type { get; set; }
        [DataMemberAttribute(Order = 4),NotNull]
        public string Time { get; set; }
        /// <summary>
        /// Value is stored as text and may be null.
        /// </summary>
        [DataMemberAttribute(Order = 5)]
        public string Value { get; set; }
        [DataMemberAttribute(Order = 6)]
        public string DisabledInTime { get; set; }
    }

    public class DbStatusHistory : DbConnector<StatusHistoryTable>
    {

        public void DeleteStatusHistory()
        {
            CleanTable();
        }

    }
}
