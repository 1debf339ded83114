/*
 * Defines one row of translated texts: an integer ID key, an English lookup key, and one string
 * column per language, each defaulting to empty instead of null.
 */
using System.Runtime.Serialization;
using CommunicatorIICommon;
using SQLite;
namespace CommunicatorII
{
    public class LanguageText : RESTable<LanguageText>
    {
        /// <summary>
        /// ID is a non-null primary key and is serialized first; the language columns follow in
        /// DataMember order 2 to 11.
        /// </summary>
        [NotNull, PrimaryKey, DataMember(Order = 0)]
        public int ID { get; set; }         //LanguageTextID

        [DataMember(Order = 1)]
        public string KeyInEnglish { get; set; } = string.Empty;

        [DataMember(Order = 2)]
        public string English { get; set; } = string.Empty;

        [DataMember(Order = 3)]
        public string Hebrew { get; set; } = string.Empty;

        [DataMember(Order = 4)]
        public string Spanish { get; set; } = string.Empty;

        [DataMember(Order = 5)]
        public string Polish { get; set; } = string.Empty;

        [DataMember(Order = 6)]
        public string Chinese { get; set; } = string.Empty;

        [DataMember(Order = 7)]
        public string Russian { get; set; } = string.Empty;

        [DataMember(Order = 8)]
        public string Portuguese { get; set; } = string.Empty;

        [DataMember(Order = 9)]
        public string Japanese { get; set; } = string.Empty;

        [DataMember(Order = 10)]
        public string Korean { get; set; } = string.Empty;

        [DataMember(Order = 11)]
        public string Romanian { get; set; } = string.Empty;
        public LanguageText()
        {

        }
    }
}
