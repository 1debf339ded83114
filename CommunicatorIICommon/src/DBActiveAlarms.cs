/*
 * Maps the active-alarms table to ActiveAlarmsTable records. DbActiveAlarms adds a delete that
 * selects rows by house, type and attribute rather than by ID, plus a call that empties the whole
 * table. Connection handling and the table helpers come from DbConnector.
 */
using System;
using System.Reflection;
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorIICommon
{
    [DataContract]
    public class ActiveAlarmsTable : RESTable<ActiveAlarmsTable>
    {
        /// <summary>
        /// ID is the key but carries no AutoIncrement attribute, so callers supply its value.
        /// </summary>
        [DataMember(Order = 0)]
        [PrimaryKey, NotNull ]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        public int HouseId { get; set; }

        [DataMember(Order = 2)]
        public int TypeId { get; set; }

        [DataMember(Order = 3)]
        public int Attribute { get; set; }

        [DataMember(Order = 4)]
        public string Time { get; set; } = string.Empty;

        /// <summary>
        /// Example output: " ID = 5 HouseId = 2 TypeId = 3 Attribute = 1 Time = " followed by the
        /// time text, with a space before each field.
        /// </summary>
        public override string ToString()
        {
            var dataString = " ID = " + ID;
            dataString += " HouseId = " + HouseId;
            dataString += " TypeId = " + TypeId;
            dataString += " Attribute = " + Attribute;
            dataString += " Time = " + Time;

            return dataString;
        }
    }

    public class DbActiveAlarms : DbConnector<ActiveAlarmsTable>
    {
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromMinutes(0);

        public override void Remove(ActiveAlarmsTable record)
        {                         

            // Only HouseId, TypeId and Attribute are passed to PrepareWhereClause, joined with
            // AND; ID plays no part in choosing the rows to delete.
            string removeString = DELETEFROM + TableName + WHERE;
            removeString += PrepareWhereClause( record, AND, new [] { "HouseId", "TypeId", "Attribute" });
            removeString += ";";

            try
            {
                var rows = ExecuteCommand(removeString);

                ErrorHandler.DebugMessage("Remove Rows Affected: " + rows + " Type: " + record.GetType());
                ErrorHandler.DebugRareMessage("Remove txtSqlQuery: " + removeString);
            }
            catch (Exception exception)
            {
                // The exception thrown from here carries this method's full name and the SQL text,
                // with the database error as its inner exception.
                var FULLNAME = MethodBaseExtensions.FullName(MethodBase.GetCurrentMethod());
                string newMessage = FULLNAME + Environment.NewLine + removeString;
                throw new Exception(newMessage, exception);
            }
        }

        public void DeleteActiveAlarms()
        {
            CleanTable();
        }
    }
}
