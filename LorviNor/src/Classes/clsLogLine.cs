/*
 * Holds one timestamped log entry with its status.
 */
using LorviNor.Enums;
using System;

namespace LorviNor.Classes
{
    public class clsLogLine
    {
        public DateTime Timestamp { get; set; }
        public string Message { get; set; }
        public int StatusVal { get; set; }
        public eLogStatus Status { get; set; }

        public clsLogLine() { }

        public clsLogLine(DateTime prmTimestamp, string prmMessage, eLogStatus prmStatus)
        {
            Timestamp = prmTimestamp;
            Message = prmMessage;
            Status = prmStatus;
            // StatusVal mirrors Status as an integer, e.g. eLogStatus.Fail gives 2; the empty
            // constructor leaves both at 0, which is None.
            StatusVal = (int)prmStatus;
        }
    }
}
