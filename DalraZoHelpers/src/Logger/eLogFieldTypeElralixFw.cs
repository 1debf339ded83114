/*
 * Numeric identifiers for log fields, grouped in separate numeric bands; ProcessName is 0, so it
 * is also the enum's default value.
 */
namespace DalraZo.Helpers.Logger
{
    public enum eLogFieldTypeElralixFw
    {
        ProcessName = 0,
        TimeStamp = 1,
        MessageType = 2,
        AppID = 3,
        AppVersion = 4,
        MachineID = 5,
        LoggedinUser = 6,
        VirtualMemoryUsage = 7,
        PhysicalMemoryUsage = 8,
        AppMemoryUsage = 9,
        ErrorType = 10,
        ServiceName = 11,
        InfoMessage = 12,
        ErrorCode = 13,
        Url = 14,
        UrlReferer = 15,
        FriendlyMessage = 16,
        ManagedThreadId = 17,
        /// <summary>
        /// The numbers jump from 17 to 30, so casting 18 to 29 gives no named member.
        /// </summary>
        HfFreq = 30,
        HfTimeStamp = 31,
        /// <summary>
        /// This block starts at 41.
        /// </summary>
        UTCTimeStamp = 41,
        ServerTimeStamp = 42,
        StepNumber = 43,
        /// <summary>
        /// Exception-related fields sit in a band starting at 100.
        /// </summary>
        ExceptionRefID = 100,
        ExceptionAllString = 101,
        ExceptionAllFriendlyMessages = 102,
        ExceptionRuleErrorLevel = 103,
        ExceptionMetaData = 104

    }
}
