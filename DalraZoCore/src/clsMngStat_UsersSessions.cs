using System;
using System.Collections.Concurrent;

namespace DalraZo.Core
{
    /// <summary>
    /// The web server's logged-in user sessions, by user token: added at login (the user, the region server),
    /// kept alive by the user's calls, removed at logout or when the session's cache item ends (clsFarmUser).
    /// </summary>
    public static class clsMngStat_UsersSessions
    {
        public class clsUserSession
        {
            public int UserID { get; set; }
            public string RegionUrl { get; set; }
            public DateTime StartDT { get; set; }
            public DateTime LastAccessDT { get; set; }
        }

        public static clsMngIns_Log LogManagerObj { get; set; }

        public static ConcurrentDictionary<string, clsUserSession> DicUsersSessions { get; } = new ConcurrentDictionary<string, clsUserSession>();

        public static void AddUserSession(string prmUserToken, int prmUserID, string prmRegionUrl)
        {
            if (string.IsNullOrWhiteSpace(prmUserToken)) return;
            DateTime now = DateTime.Now;
            DicUsersSessions[prmUserToken] = new clsUserSession { UserID = prmUserID, RegionUrl = prmRegionUrl, StartDT = now, LastAccessDT = now };
        }

        public static void KeepAliveUserSession(string prmUserToken)
        {
            clsUserSession session;
            if (!string.IsNullOrWhiteSpace(prmUserToken) && DicUsersSessions.TryGetValue(prmUserToken, out session))
            {
                session.LastAccessDT = DateTime.Now;
            }
        }

        /// <param name="prmIsLogout">true when the user logs out, false when the session's cache item ended</param>
        public static void RemoveUserSession(string prmUserToken, bool prmIsLogout)
        {
            clsUserSession session;
            if (!string.IsNullOrWhiteSpace(prmUserToken) && DicUsersSessions.TryRemove(prmUserToken, out session) && LogManagerObj != null)
            {
                LogManagerObj.AddInfoMessageToLog(string.Format("User session ended ({0}): user {1}", prmIsLogout ? "logout" : "expired", session.UserID));
            }
        }
    }
}
