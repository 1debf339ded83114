using System.Collections.Generic;

namespace DalraZo.Core
{
    /// <summary>A user's alarm contact (clsFarmUser.LstContacts).</summary>
    public class clsContact
    {
        public int Priority { get; set; }
        public bool IsActive { get; set; }
        public string DisplayName { get; set; }
        public string PhoneNumber { get; set; }
        public string Mobile { get; set; }
        public string EmailAddress { get; set; }
        public string AlarmNotificationFrom { get; set; }
        public string AlarmNotificationTo { get; set; }
        public bool IsAlarmNotificationTimeLimited { get; set; }
        public string Language { get; set; }
        public bool IsResetAlarmPermission { get; set; }
        public bool IsRecievesStatusReport { get; set; }
        public List<int> LstAlarmNotificationTypes { get; set; } = new List<int>();
        public List<int> LstAlarmNotificationWeekDays { get; set; } = new List<int>();
        public string PinCodeForInCalls { get; set; }
        public bool CallBeforeTextMsg { get; set; }
        public int DailyFrequency { get; set; }
    }
}
