using System;

namespace Velvono.Interfaces.Models
{
    public class clsAlarm
    {
        public int HouseNumber;
        public int Day;
        public TimeSpan? AlarmTime;
        public bool IsActive;
        public string Message;

        public clsAlarm() { }

        public clsAlarm(int HouseNumber, int Day, TimeSpan? AlarmTime, bool IsActive, string Message)
        {
            this.HouseNumber = HouseNumber;
            // -1 is stored as day 0; other negative days are kept.
            this.Day = Day == -1 ? 0 : Day;
            this.AlarmTime = AlarmTime;
            this.IsActive = IsActive;
            this.Message = Message;
        }
    }
}
