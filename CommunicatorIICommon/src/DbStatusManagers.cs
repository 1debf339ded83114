/*
 * Defines the serializable status-report schedule row, which holds an operator reference, a
 * times-per-day count and one int per weekday, plus a connector whose delete calls the inherited
 * CleanTable.
 */
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorIICommon
{
    [DataContract]
    public class StatusManagersTable : RESTable<StatusManagersTable>
    {
        /// <summary>
        /// There is no AutoIncrement, so the caller supplies a distinct ID.
        /// </summary>
        [DataMemberAttribute(Order = 0)]
        [NotNull, Unique, PrimaryKey]
        public int ID { get; set; }
        /// <summary>
        /// Plain int; no foreign-key constraint ties it to an operator row.
        /// </summary>
        [DataMemberAttribute(Order = 1)]
        public int OperatorID { get; set; }
        [DataMemberAttribute(Order = 2)]
        public int TimesInDay { get; set; }
        /// <summary>
        /// The weekday ints have no encoding defined here.
        /// </summary>
        [DataMemberAttribute(Order = 3)]
        public int MondaySchedule { get; set; }
        [DataMemberAttribute(Order = 4)]
        public int TuesdaySchedule { get; set; }
        [DataMemberAttribute(Order = 5)]
        public int WednesdaySchedule { get; set; }
        [DataMemberAttribute(Order = 6)]
        public int ThursdaySchedule { get; set; }
        [DataMemberAttribute(Order = 7)]
        public int FridaySchedule { get; set; }
        [DataMemberAttribute(Order = 8)]
        public int SaturdaySchedule { get; set; }
        [DataMemberAttribute(Order = 9)]
        public int SundaySchedule { get; set; }
    }

    public class DbStatusManagers : DbConnector<StatusManagersTable>
    {

        public void DeleteStatusManagers()
        {
            CleanTable();
        }
    }
}
