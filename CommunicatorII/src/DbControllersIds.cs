/*
 * Defines a table of controller identifier strings keyed by an auto-incremented integer, with a
 * connector that only sets a two-second timeout.
 */
using CommunicatorIICommon;
using System;
using System.Runtime.Serialization;
using SQLite;


namespace CommunicatorII
{
    [DataContract]
    public class ControllersIDs : RESTable<ControllersIDs>
    {
        [PrimaryKey]
        [NotNull]
        [AutoIncrement]
        [Unique]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [NotNull]
        [DataMember(Order = 1)]
        public string ControllerId { get; set; }

        /// <summary>
        /// Both constructors set ID to Int32.MinValue and never leave ControllerId null; the
        /// parameterless one uses an empty string.
        /// </summary>
        public ControllersIDs()
        {
            ID = Int32.MinValue;
            ControllerId = string.Empty;
        }

        public ControllersIDs(string strControllerID)
        {
            ID = Int32.MinValue;
            ControllerId = strControllerID;
        }
    }

    public class DbControllersIds : DbConnector<ControllersIDs>
    {
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromSeconds(2);
    }
}
