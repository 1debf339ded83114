/*
 * Defines the serializable disabled-alarm-type row and its connector, which adds only a one-minute
 * TimeOut and a delete that calls the inherited CleanTable.
 */
using System;
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorIICommon
{
    [DataContract]
    		public class DisabledTypesTable : RESTable<DisabledTypesTable>
    		{
    			/// <summary>
    			/// ID has no AutoIncrement, so the caller must supply a distinct key.
    			/// </summary>
    			[PrimaryKey, NotNull, Unique,DataMemberAttribute(Order=0)]
    			public int ID { get; set; }
    			[DataMemberAttribute(Order = 1)]
    			public int TypeId { get; set; }
    			/// <summary>
    			/// Defaults to an empty string so the NotNull column gets a value when it is left
    			/// unset.
    			/// </summary>
    			[NotNull, DataMemberAttribute(Order = 2)]
    			public string StartTime { get; set; } = string.Empty;
    			[NotNull, DataMemberAttribute(Order = 3)]
    			public string EndTime { get; set; } = string.Empty;
    		}
    
    public class DbDisabledAlarms : DbConnector<DisabledTypesTable>
        {
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromMinutes(1);

        public void DeleteDisabledTypes()
        {
            CleanTable();
        }
    }
}
