using SQLite;
using System.Runtime.Serialization;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>
    /// A class that presents a row in Disable-Types table of DB.
    /// It has DB attributes for direct reflection.
    /// </summary>
    [DataContract]
    public class DisabledTypesTable : RESTable<DisabledTypesTable>
    {
        [PrimaryKey, NotNull, Unique]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        public int TypeId { get; set; }

        /// <summary>
        /// The start time in which disabling alarms (soon is the type), will be active. 
        /// </summary>
        [NotNull]
        [DataMember(Order = 2)]
        public string StartTime { get; set; } = string.Empty;

        /// <summary>
        /// The end time in which disabling alarms (soon is the type), will be active. 
        /// Stored in DB as string type.
        /// </summary>
        [DataMember(Order = 3), NotNull]
        public string EndTime { get; set; } = string.Empty;


        public DisabledTypesTable()
        { }

        public bool TimeSuitable()
        {
            return Extensions.TimeSuitable(StartTime, EndTime);
        }

        public DisabledTypesTable(int nTypeID)
        {
            TypeId = nTypeID;
        }
    }
}
