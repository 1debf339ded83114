namespace Velvono.Interfaces.Models
{
    public class AlarmData
    {
        public string m_strAlarmMsg;
        public structDT m_objAlarmDT;
        public structDT m_objControllerDT;
        public bool IsActive;
    }
}
