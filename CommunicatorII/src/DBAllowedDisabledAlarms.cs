/*
 * Declares a row type holding an integer key, an English key text, its English text and an integer
 * flag, plus a connector that adds nothing to its generic base except a two-second timeout.
 */
using CommunicatorIICommon;
using System;
using System.Runtime.Serialization;
using SQLite;


namespace CommunicatorII
{
    public class AllowedDisabledAlarms : RESTable<AllowedDisabledAlarms>
    {
        [PrimaryKey]
        [NotNull]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        /// <summary>
        /// Both text columns start as empty strings, not null, on a new instance.
        /// </summary>
        [DataMember(Order = 1)]
        public string KeyInEnglish { get; set; } = string.Empty;

        [DataMember(Order = 2)]
        public string English { get; set; } = string.Empty;

        [DataMember(Order = 3)]
        public int CouldBeDisabled { get; set; }
    }

    public class DBAllowedDisabledAlarms : DbConnector<AllowedDisabledAlarms>
    {
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromSeconds(2);
    }
}
