/*
 * Writes one column at a time into the hardware profile table through raw SQL. The update method
 * checks the column name and doubles quotes in the value. It then tries an UPDATE over the whole
 * table, and when that returns 0 or throws, it falls back to an INSERT of a row holding only that
 * column. The catch blocks log through the error handler without rethrowing, and the method
 * returns nothing.
 */
using CommunicatorIICommon;
using System;
using System.Text.RegularExpressions;
using System.Runtime.Serialization;
using SQLite;


namespace CommunicatorII
{
    [DataContract]
    public class HardwareProfile : RESTable<HardwareProfile>
    {
        [PrimaryKey]
        [NotNull]
        [Unique]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        public Boolean Sms { get; set; }

        [DataMember(Order = 2)]
        public Boolean PushNotification { get; set; }

        [DataMember(Order = 3)]
        public Boolean Email { get; set; }

        [DataMember(Order = 4)]
        public Boolean GPRSDataInUse { get; set; }

        [DataMember(Order = 5)]
        public Boolean LineModem { get; set; }

        [DataMember(Order = 6)]
        public String com_port { get; set; }

        [DataMember(Order = 7)]
        public String baud_rate { get; set; }

        [DataMember(Order = 8)]
        public String modem_quality { get; set; }

        [DataMember(Order = 9)]
        public String ModemNumber { get; set; }
    }

    public class DbHardwareProfile : DbConnector<HardwareProfile>
    {
        public void UpdateHardwareProfileTable(string Name, string value)
        {
            // A null or empty value is rejected here, unlike in the generator profile update, so
            // this method cannot clear a column to ''.
            if (String.IsNullOrEmpty(Name) || String.IsNullOrEmpty(value))
            {
                ErrorHandler.ErrorMessage(" Error update HardwareProfile table Name is empty or value is null.");
                return;
            }
            // The name goes into the SQL unquoted as a column identifier, so only letters, digits
            // and underscores pass; "baud_rate" is accepted and "baud rate" is refused.
            if (!Regex.IsMatch(Name, "^[A-Za-z0-9_]+$"))
            {
                ErrorHandler.ErrorMessage(" Error update HardwareProfile table Name is not a valid column name");
                return;
            }
            value = value.Replace("'", "''");
            
            int ret = 0;
            try
            {
                // There is no WHERE clause, so the column is set on every existing row; for Name
                // "com_port" and value "a'b" the text becomes UPDATE HardwareProfile  SET com_port
                // = 'a''b'.
                String command = String.Format("UPDATE HardwareProfile " +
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
                if(ret == 0)
                {
                    ErrorHandler.ErrorMessage("Error update Hardware profile table");
                }
            }
            // A zero, whether returned or set by the catch, leads to an INSERT that fills only
            // this column and leaves the row's other columns to the table's defaults.
            if (ret == 0) //if there were no rows to be updated the command above, create a new entry in the table
            {
                try 
                { 
                    String command = String.Format("INSERT INTO HardwareProfile " +
                                                    "( {0})  VALUES('{1}')"
                                                    ,Name, value);

                ret = ExecuteCommand(command);
                if (ret == 0)
                    ErrorHandler.ErrorMessage(" Error Insert or update HardwareProfile table");
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
                finally
                {
                    if (ret == 0)
                    {
                        ErrorHandler.ErrorMessage("Error update Hardware profile table");
                    }
                }
            }
        }

        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromSeconds(2);
}
}
