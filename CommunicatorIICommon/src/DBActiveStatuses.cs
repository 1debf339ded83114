/*
 * Maps the active-statuses table to ActiveStatusesTable records, and gives DbActiveStatuses a
 * single call that empties the table through CleanTable.
 */
using System;
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorIICommon
{
    [DataContract]
    public class ActiveStatusesTable: RESTable<ActiveStatusesTable>
    {
        /// <summary>
        /// AutoIncrement leaves ID to the database: the SQLite connector leaves it out of
        /// UpdatableFields and reads it back after an insert.
        /// </summary>
        [PrimaryKey, AutoIncrement, NotNull, Unique]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [NotNull]
        [DataMember(Order = 1)]
        public int HouseId { get; set; }

        [NotNull]
        [DataMember(Order = 3)]
        public int Type { get; set; }

        [NotNull]
        [DataMember(Order = 4)]
        public string Time { get; set; }

        [DataMember(Order = 5)]
        public string Value { get; set; }
    }
    public class DbActiveStatuses : DbConnector<ActiveStatusesTable> 
    {
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromMinutes(0);

        public  void DeleteActiveStatus ()
        {
            CleanTable();
        }
    }
}
