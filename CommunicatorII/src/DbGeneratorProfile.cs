/*
 * Keeps a generator status snapshot as text columns and updates it one column at a time with raw
 * SQL. The method checks the column name and doubles quotes in the value. It runs an UPDATE over
 * the whole table, and when that returns 0 or throws, it inserts a row holding only that column.
 * The catch blocks log without rethrowing, and the method returns nothing.
 */
using CommunicatorIICommon;
using System;
using System.Runtime.Serialization;
using System.Text.RegularExpressions;
using SQLite;


namespace CommunicatorII
{
    [DataContract]
    public class GeneratorProfile : RESTable<GeneratorProfile>
    {
        [PrimaryKey]
        [NotNull]
        [Unique]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        public string FuelLevel { get; set; }

        [DataMember(Order = 2)]
        public string UnitState { get; set; }

        [DataMember(Order = 3)]
        public string UnitRunningOrRest { get; set; }

        [DataMember(Order = 4)]
        public string OilPSI { get; set; }

        [DataMember(Order = 5)]
        public string WaterTemp { get; set; }

        [DataMember(Order = 6)]
        public string ACVoltsL1ToNeutral { get; set; }

        [DataMember(Order = 7)]
        public string ACVoltsL2ToNeutral { get; set; }

        [DataMember(Order = 8)]
        public string ACVoltsL1ToL2 { get; set; }

        [DataMember(Order = 9)]
        public string AmpL1 { get; set; }

        [DataMember(Order = 10)]
        public string AmpL2 { get; set; }

        [DataMember(Order = 11)]
        public string RunningHours { get; set; }

        [DataMember(Order = 12)]
        public string DCBattery { get; set; }

        [DataMember(Order = 13)]
        public string TransferSwitchPosition { get; set; }

        [DataMember(Order = 14)]
        public string TimeStamp { get; set; }

        public GeneratorProfile()
        {
        }
    }

    public class DbGeneratorProfile : DbConnector<GeneratorProfile>
    {
        public void UpdateGenaratorProfileTable(string Name, string value)
        {
            // Only the name must be non-empty; a null value is allowed and, because String.Format
            // prints null as nothing, it writes '' into the column.
            if (String.IsNullOrEmpty(Name))
            {
                ErrorHandler.ErrorMessage(" Error update GeneratorProfile table Name is empty");
                return;
            }
            // The name goes into the SQL unquoted, so only letters, digits and underscores pass;
            // "OilPSI" is accepted and "Oil PSI" is refused.
            if (!Regex.IsMatch(Name, "^[A-Za-z0-9_]+$"))
            {
                ErrorHandler.ErrorMessage(" Error update GeneratorProfile table Name is not a valid column name");
                return;
            }
            // Doubling quotes keeps the value inside its SQL literal, so 12'5 becomes 12''5; the
            // null-conditional call leaves a null value null.
            value = value?.Replace("'", "''");

            int ret = 0;
            try
            {
                // There is no WHERE clause, so the column is set on every row; for Name
                // "FuelLevel" and value "80" the text is UPDATE GeneratorProfile  SET FuelLevel =
                // '80'.
                String command = String.Format("UPDATE GeneratorProfile " +
                                                " SET {0} = '{1}' ", Name, value);
                ret = ExecuteCommand(command);
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
                ret = 0; //means no rows have been updated
            }
            finally
            {
                // This block runs after both success and exception, so a zero from either path is
                // logged before the insert is tried.
                if (ret == 0)
                {
                    ErrorHandler.ErrorMessage("Error update Hardware profile table");
                }
            }
            // A zero, whether returned or set by the catch, leads to an INSERT of a row with only
            // this column set; this is also how an empty table gains its first row.
            if (ret == 0) //if there were no rows to be updated the command above, create a new entry in the table
            {
                try
                {
                    String command = String.Format("INSERT INTO GeneratorProfile " +
                                                        "( {0})  VALUES('{1}')"
                                                        , Name, value);

                    // If the insert also returns 0, it is logged both here and in the finally
                    // block below.
                    ret = ExecuteCommand(command);
                    if (ret == 0)
                        ErrorHandler.ErrorMessage(" Error Insert or update GeneratorProfile table");
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
                finally
                {
                    if (ret == 0)
                    {
                        ErrorHandler.ErrorMessage("Error update GeneratorProfile  table");
                    }
                }
            }
        }

        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromSeconds(2);
    }
}
