/*
 * Records one alarm for a house: its day, time of day, active flag and message.
 */
namespace Element.Common.Models
{
    using System;

    public class Alarm
    {
        public int HouseNumber { get; set; }

        public int Day { get; set; }

        public TimeSpan AlarmTime { get; set; }

        public bool IsActive { get; set; }

        public string Message { get; set; }

        public Alarm(int houseNum, int day, TimeSpan alarmTime, bool isActive, string msg)
        {
            this.HouseNumber = houseNum;
            // A day of -1 is stored as 0, so Alarm(3, -1, ...) gets Day 0.
            this.Day = day == -1 ? 0 : day;
            this.AlarmTime = alarmTime;
            this.IsActive = isActive;
            this.Message = msg;
        }
    }

}
