/*
 * Describes digital input configuration rows and finds them by input number. The DataRow
 * constructor copies whichever known columns are present. The connector's lookup scans its rows
 * for the first one with a matching DI_Number.
 */
using CommunicatorIICommon;
using System;
using System.Data;
using System.Linq;
using System.Runtime.Serialization;
using SQLite;


namespace CommunicatorII
{
    [DataContract]
    public class DigitalInput : RESTable<DigitalInput>
    {
        [PrimaryKey]
        [NotNull]
        [AutoIncrement]
        [Unique]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        [NotNull]
        public int DI_Number { get; set; }

        /// <summary>
        /// TextMessage starts empty, not null, so a row built from a table without that column
        /// still carries a string.
        /// </summary>
        [DataMember(Order = 2)]
        public string TextMessage { get; set; } = string.Empty;

        [DataMember(Order = 3)]
        [NotNull]
        public int DelayBeforeNotification { get; set; }
        
        [DataMember(Order = 4)]
        [NotNull]
        public int NC_NO { get; set; }

        [DataMember(Order = 5)]
        [NotNull]
        public int AllowToReset { get; set; }

        [DataMember(Order = 6)]
        [NotNull]
        public int Active { get; set; }

        public DigitalInput()
        {}

        /// <summary>
        /// Each column is copied only if present, so missing ones keep 0 or the empty text; cells
        /// go straight to Convert.ToInt32, where a DBNull cell throws InvalidCastException.
        /// </summary>
        public DigitalInput(DataRow dataRow)
        {
            if (dataRow.Table.Columns.Contains("DI_Number"))
                DI_Number = Convert.ToInt32(dataRow["DI_Number"]);
            if (dataRow.Table.Columns.Contains("TextMessage"))
                TextMessage = dataRow["TextMessage"].ToString();
            if (dataRow.Table.Columns.Contains("DelayBeforeNotification"))
                DelayBeforeNotification = Convert.ToInt32(dataRow["DelayBeforeNotification"]);
            if (dataRow.Table.Columns.Contains("DelayBeforeNotification"))
                DelayBeforeNotification = Convert.ToInt32(dataRow["DelayBeforeNotification"]);
            if (dataRow.Table.Columns.Contains("NC_NO"))
                NC_NO = Convert.ToInt32(dataRow["NC_NO"]);
            if (dataRow.Table.Columns.Contains("AllowToReset"))
                AllowToReset = Convert.ToInt32(dataRow["AllowToReset"]);
            if (dataRow.Table.Columns.Contains("Active"))
                Active = Convert.ToInt32(dataRow["Active"]);
        }
    }

    public class DbDigitalInput  : DbConnector<DigitalInput>
    {
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromSeconds(2);

        /// <summary>
        /// Returns null when no row has that number; if several rows match, the first in the
        /// connector's enumeration order is returned.
        /// </summary>
        public DigitalInput GetDigitalInputRow(int DI)
        {
            return this.FirstOrDefault(one => one.DI_Number == DI);
        }
    }
}
