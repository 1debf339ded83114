/*
 * Defines the Language row type used by the generic table layer, and a connector that runs reader
 * commands against Language rows with a ten-minute timeout.
 */
using System;
using System.Runtime.Serialization;
using CommunicatorIICommon;
using SQLite;

namespace CommunicatorII
{
    public class Language : RESTable<Language>
    {
        /// <summary>
        /// ID is a non-null primary key and is serialized first.
        /// </summary>
        [NotNull, PrimaryKey, DataMember(Order = 0)]
        public int ID { get; set; }         //run_time_number

        [DataMember(Order = 1)]
        public string Name { get; set; } = string.Empty;        //Language's name

        [DataMember(Order = 2)]
        public bool isActive { get; set; }

        [DataMember(Order = 3)]
        public string ImgFlag { get; set; } = string.Empty;

        [DataMember(Order = 4)]
        public int ColPosInLanguageText { get; set; }

        [DataMember(Order = 5)]
        public bool RTL { get; set; } 
       
        public Language()
        {

        }
    }

    public class DBLanguages : DbConnector<Language>
    {
        /// <summary>
        /// Returns only the base reader call's success flag, not any rows.
        /// </summary>
        public bool GetDataFromTable(string CommandText, object[] array)
        {
            return ExecuteCommandDataReader(CommandText, array);
        }
        public override TimeSpan TimeOut { get; set; } = new TimeSpan(0, 10, 0);
    }
}
