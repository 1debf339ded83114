using System;
using System.Runtime.InteropServices;

namespace LorviNor.Contract
{
    // Reads and sets the machine's clock for the web site (GetSystemTimeInfo) and the updater (SetSystemTimeInfo).
    public static class clsMngStat_SystemDateTimeHelpers
    {
        [StructLayout(LayoutKind.Sequential)]
        private struct SYSTEMTIME
        {
            public ushort wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
        }

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool SetLocalTime(ref SYSTEMTIME prmTime);

        public static clsSystemTimeInfo GetSystemTimeInfo()
        {
            return new clsSystemTimeInfo { SystemDateTime = DateTime.Now, TimeZoneId = TimeZoneInfo.Local.Id };
        }

        public static clsSystemTimeInfo SetSystemTimeInfo(clsSystemTimeInfo prmSystemTimeInfo)
        {
            DateTime dtNew = prmSystemTimeInfo.SystemDateTime;
            SYSTEMTIME stNew = new SYSTEMTIME
            {
                wYear = (ushort)dtNew.Year, wMonth = (ushort)dtNew.Month, wDayOfWeek = (ushort)dtNew.DayOfWeek, wDay = (ushort)dtNew.Day,
                wHour = (ushort)dtNew.Hour, wMinute = (ushort)dtNew.Minute, wSecond = (ushort)dtNew.Second, wMilliseconds = (ushort)dtNew.Millisecond
            };
            if (!SetLocalTime(ref stNew))
            {
                throw new InvalidOperationException(string.Format("Setting the system time failed, error {0}.", Marshal.GetLastWin32Error()));
            }
            return GetSystemTimeInfo();
        }
    }
}
