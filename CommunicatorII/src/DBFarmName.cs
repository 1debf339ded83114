/*
 * Turns key/value rows into a single farm name. The row type, built from a DataRow, keeps a value
 * only when the row's Key is FarmName. The connector reads its first stored row once, at
 * construction, and that fixes the name for the connector's lifetime.
 */
using CommunicatorIICommon;
using System;
using System.Data;
using System.Linq;
using System.Runtime.Serialization;

namespace CommunicatorII
{
    [DataContract]
    public class FarmNameTable : RESTable<FarmNameTable>
    {
        [DataMember]
        public string ID { get; set; }

        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// this is a default constructor. do not remove it!!!!
        /// </summary>
        public FarmNameTable()
        {
        }

        /// <summary>
        /// Constructs an instance matching the specified row from an FarmNameTable DataTable
        /// </summary>
        /// <param name="dataRow">An  row</param>
        public FarmNameTable(DataRow dataRow)
        {
            // Rows from a table without a Key column, or with any other key, leave Name null.
            if (dataRow.Table.Columns.Contains("Key"))
            {
                if (dataRow["Key"].ToString() == "FarmName")
                {
                    Name = dataRow["value"].ToString();
                    // Single quotes are doubled so the name can sit inside a quoted SQL literal;
                    // for example, a'b becomes a''b.
                    Name = Name.Replace("'", "''");
                }
            }
        }
    }

    public class DBFarmName : DbConnector<FarmNameTable>
    {
        /// <summary>
        /// Returns "Unknown" for an empty table; otherwise it returns the first row's Name, which
        /// may itself be null.
        /// </summary>
        private string GetFarmName()
        {
            if (!this.Any())
                return "Unknown";
            return this.ElementAt(0).Name;
        }

        public string FarmName { get; }

        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromMinutes(1);

        public DBFarmName()
        {
            FarmName = GetFarmName();
        }
    }
}
