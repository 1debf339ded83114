namespace Element.Common.Models
{
    /// <summary>
    /// This enum represents the data structure of Alarms entity in the dashboard data object.
    /// </summary>   
    public enum DashboardAlarmFields
    {
        Alarm_House,
        Alarm_Room,
        Alarm_Day,
        Alarm_Time,
        Alarm_Message,
        Alarm_IsActive
    }    
}
