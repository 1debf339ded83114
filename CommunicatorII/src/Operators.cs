using System;
using System.Data;
using System.Linq;
using System.Runtime.Serialization;
using CommunicatorIICommon;
using SQLite;

namespace CommunicatorII
{
    /// <summary>
    /// The service's operators: CommunicatorIICommon's columns and what the service adds to them
    /// (whether the operator is active, a call before the text message, the PIN of the voice menu).
    /// </summary>
    [DataContract]
    public class OperatorsTable : RESTable<OperatorsTable>
    {
        [DataMember(Order = 0), NotNull, PrimaryKey, AutoIncrement, Unique]
        public int ID { get; set; }
        [DataMember(Order = 1)]
        public string Name { get; set; }
        [DataMember(Order = 2)]
        public string PhoneNumber { get; set; }
        [DataMember(Order = 3)]
        public string SMSNumber { get; set; }
        [DataMember(Order = 4)]
        public string Email { get; set; }
        [DataMember(Order = 5)]
        public string FromTime { get; set; }
        [DataMember(Order = 6)]
        public string ToTime { get; set; }
        [DataMember(Order = 7)]
        public int Language { get; set; }
        [DataMember(Order = 8)]
        public int ResetMaster { get; set; }
        [DataMember(Order = 9)]
        public int StatusReportMember { get; set; }
        [DataMember(Order = 10)]
        public string Password { get; set; }
        [DataMember(Order = 11)]
        public int SendToVoiceMsg { get; set; }
        [DataMember(Order = 12)]
        public int SendToTextMsg { get; set; }
        [DataMember(Order = 13)]
        public int SendToEmailMsg { get; set; }
        [DataMember(Order = 14)]
        public bool Push_Notification { get; set; }
        [DataMember(Order = 15)]
        public bool Day1 { get; set; }
        [DataMember(Order = 16)]
        public bool Day2 { get; set; }
        [DataMember(Order = 17)]
        public bool Day3 { get; set; }
        [DataMember(Order = 18)]
        public bool Day4 { get; set; }
        [DataMember(Order = 19)]
        public bool Day5 { get; set; }
        [DataMember(Order = 20)]
        public bool Day6 { get; set; }
        [DataMember(Order = 21)]
        public bool Day7 { get; set; }
        [DataMember(Order = 22)]
        public int IsActive { get; set; } = 1;
        [DataMember(Order = 23)]
        public int CallBeforeTextMsg { get; set; }
        [DataMember(Order = 24)]
        public string PinCode { get; set; }

        public OperatorsTable()
        {
        }

        /// <summary>An operator of the web app's operators table: the columns it holds, by name.</summary>
        public OperatorsTable(DataRow dataRow)
        {
            foreach (var property in GetType().GetProperties())
            {
                if (property.Name == "ID" || !dataRow.Table.Columns.Contains(property.Name) || dataRow[property.Name] == DBNull.Value)
                    continue;
                object value = dataRow[property.Name];
                property.SetValue(this, property.PropertyType == typeof(bool) && !(value is bool)
                    ? (object)(Convert.ToString(value) == "1" || string.Equals(Convert.ToString(value), "true", StringComparison.OrdinalIgnoreCase))
                    : Convert.ChangeType(value, property.PropertyType));
            }
        }
    }

    public class DbOperators : DbConnector<OperatorsTable>
    {
        public void DeleteOperators()
        {
            CleanTable();
        }

        public bool Contains(int id)
        {
            return this.Any(one => one.ID == id);
        }

        public void Remove(int id)
        {
            var record = this.FirstOrDefault(one => one.ID == id);
            if (record != null)
                Remove(record);
        }
    }
}
