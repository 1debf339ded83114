using System;
using System.Data.SqlServerCe;
using CommunicatorIICommon;

namespace SmsSenderService
{
    /// <summary>
    /// Tells the Communicator II service the modem's state where it reads it: the HardwareProfile row of the alarms
    /// database they share (Sms True/False, modem_quality, ModemNumber), which the communicator reports to the web app.
    /// </summary>
    public class NotifyAlarmServer
    {
        public static NotifyAlarmServer Instance { get; } = new NotifyAlarmServer();

        public void CreateMsgModemOn()
        {
            Write("Sms", Convert.ToString(true));
        }

        public void CreateMsgModemOff()
        {
            Write("Sms", Convert.ToString(false));
        }

        public void CreateMsgModemQuality(string modemQuality)
        {
            Write("modem_quality", modemQuality);
        }

        public void SendModemNumber(string modemNumber)
        {
            Write("ModemNumber", modemNumber);
        }

        /// <summary>Sets the column of the row, as the communicator's UpdateHardwareProfileTable does: the row is made when there is none.</summary>
        private void Write(string column, string value)
        {
            try
            {
                SqlCeConnection connection = AlarmsSqlCompactConnection.Singleton;
                lock (connection)
                {
                    var command = new SqlCeCommand("UPDATE HardwareProfile SET " + column + " = @value", connection);
                    var parameter = command.CreateParameter();
                    parameter.ParameterName = "@value";
                    parameter.Value = value;
                    command.Parameters.Add(parameter);
                    if (command.ExecuteNonQuery() == 0)
                    {
                        command.CommandText = "INSERT INTO HardwareProfile (" + column + ") VALUES (@value)";
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
        }
    }
}
