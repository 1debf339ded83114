using System;

namespace CommunicatorII
{
    /// <summary>The service's helpers beside CommunicatorIICommon's: its version and network state, time windows, voice speed.</summary>
    public static class Extensions
    {
        public static int GetComm2Version() => CommunicatorIICommon.Extensions.GetComm2Version();

        public static void SetComm2Version(int version) => CommunicatorIICommon.Extensions.SetComm2Version(version);

        public static bool CheckNet() => CommunicatorIICommon.Extensions.CheckNet();

        /// <summary>
        /// True when now is between the two times (of day, or whole dates); a window past midnight wraps.
        /// No window at all (both empty, as the web app's disabled alarms have) is always.
        /// </summary>
        public static bool TimeSuitable(string from, string to)
        {
            if (string.IsNullOrEmpty(from) && string.IsNullOrEmpty(to))
                return true;
            DateTime start, end;
            if (!DateTime.TryParse(from, out start) || !DateTime.TryParse(to, out end))
                return false;
            DateTime now = DateTime.Now;
            if (start.Date != end.Date || start.Date != DateTime.Today)
                return start <= now && now <= end;
            TimeSpan time = now.TimeOfDay;
            return start.TimeOfDay <= end.TimeOfDay
                ? start.TimeOfDay <= time && time <= end.TimeOfDay
                : time >= start.TimeOfDay || time <= end.TimeOfDay;
        }

        /// <summary>The web app's speech speed (0 .. 10, 5 normal) as a synthesizer rate (-10 .. 10).</summary>
        public static int GetRealSpeechSpeed(this int speed)
        {
            return Math.Max(-10, Math.Min(10, (speed - 5) * 2));
        }
    }
}
