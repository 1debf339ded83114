using System.Threading;

namespace CommunicatorII
{
    /// <summary>
    /// What the alarm jobs and the line modem share: whether a new alarm came in, and the one voice line
    /// (event_syckRamkol is held while a message is played, or while a call is in progress).
    /// </summary>
    public class Ccounter
    {
        public static Ccounter Instance { get; } = new Ccounter();

        public volatile bool m_bIsNewAlarmAdded;
        public volatile bool m_bIsDuringRamkolWorking;
        public readonly AutoResetEvent event_syckRamkol = new AutoResetEvent(true);
        private volatile bool _incomingCallExist;

        public bool GetIsIncomingCallExist()
        {
            return _incomingCallExist;
        }

        public void SetIncomingCallExist(bool exist)
        {
            _incomingCallExist = exist;
        }
    }
}
