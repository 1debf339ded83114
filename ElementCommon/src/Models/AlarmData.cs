/*
 * Holds one alarm's message, its alarm and controller timestamps, and its on or off state.
 */
namespace Element.Common.Models
{
    public class AlarmData
    {
        #region sshapce specific memebers

        public string m_strAlarmMsg;

        public StructDT m_objAlarmDT;

        public StructDT m_objControllerDT;

        public bool m_boolAlarmState;
        #endregion
    }
}
