namespace Velvono.Interfaces.Models
{
    public class clsTempReminderStatus
    {
        public string TempReminderMsg;
        public string ReferenceTemperatureMsg;
        public string PreviousTemperatureMsg;
        public string ReminderDayMsg;
        public string ReferenceTemperature;
        public string PreviousTemperature;
        public int ReminderDay;
    }
}
