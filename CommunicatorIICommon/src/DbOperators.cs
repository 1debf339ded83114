/*
 * Defines the serializable operator row, which holds contact details, a time window, a language
 * and per-channel and per-day settings, plus a connector whose delete calls the inherited
 * CleanTable.
 */
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorIICommon
{
    [DataContract]
    public class OperatorsTable : RESTable<OperatorsTable>
    {
        /// <summary>
        /// AutoIncrement lets SQLite assign the key.
        /// </summary>
        [DataMemberAttribute(Order = 0)]
        [NotNull, PrimaryKey,AutoIncrement, Unique]
        public int ID { get; set; }
        [DataMemberAttribute(Order = 1)]
        public string Name { get; set; }
        [DataMemberAttribute(Order = 2)]
        public string PhoneNumber { get; set; }
        [DataMemberAttribute(Order = 3)]
        public string SMSNumber { get; set; }
        [DataMemberAttribute(Order = 4)]
        public string Email { get; set; }  
        [DataMemberAttribute(Order = 5)]
        public string FromTime { get; set; }  
        [DataMemberAttribute(Order = 6)]
        public string ToTime { get; set; }
        /// <summary>
        /// Language is an int code with no range check here.
        /// </summary>
        [DataMemberAttribute(Order = 7)]
        public int Language { get; set; }
        /// <summary>
        /// ResetMaster, StatusReportMember and the SendTo*Msg fields are int columns, while
        /// Push_Notification and Day1 to Day7 are bool; the ints have no fixed range.
        /// </summary>
        [DataMemberAttribute(Order = 8)]
        public int ResetMaster { get; set; }
        [DataMemberAttribute(Order = 9)]
        public int StatusReportMember { get; set; }
        [DataMemberAttribute(Order = 10)]
        public string Password { get; set; }
        [DataMemberAttribute(Order = 11)]
        public int SendToVoiceMsg { get; set; }
        [DataMemberAttribute(Order = 12)]
        public int SendToTextMsg { get; set; }
        [DataMemberAttribute(Order = 13)]
        public int SendToEmailMsg { get; set; }
        [DataMemberAttribute(Order = 14)]
        public bool Push_Notification { get; set; }
        /// <summary>
        /// These are seven separate day flags, and nothing here ties a number to a weekday.
        /// </summary>
        [DataMemberAttribute(Order = 15)]
        public bool Day1 { get; set; }
        [DataMemberAttribute(Order = 16)]
        public bool Day2 { get; set; }
        [DataMemberAttribute(Order = 17)]
        public bool Day3 { get; set; }
        [DataMemberAttribute(Order = 18)]
        public bool Day4 { get; set; }
        [DataMemberAttribute(Order = 19)]
        public bool Day5 { get; set; }
        [DataMemberAttribute(Order = 20)]
        public bool Day6 { get; set; }
        [DataMemberAttribute(Order = 21)]
        public bool Day7 { get; set; }
    }

    public class DbOperators : DbConnector<OperatorsTable>
    {
        public void DeleteOperators()
        {
            CleanTable();
        }
    }
}
