using System.Collections.Concurrent;

namespace DalraZo.Core
{
    /// <summary>
    /// The gateway and web server's log fields: the file and database log writers name a field by this enum
    /// (the base fields keep the numbers of DalraZo.Helpers.Logger.eLogFieldTypeElralixFw).
    /// </summary>
    public enum eLogFieldType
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
        LogMessage = 18,
        LogActionID = 20,
        LogActionType = 21,
        LogActionTypeIsEndOfMethodAction = 22,
        Sender = 23,
        MethodName = 24,
        RuntimeMode = 25,
        HfFreq = 30,
        HfTimeStamp = 31,
        UTCTimeStamp = 41,
        ServerTimeStamp = 42,
        StepNumber = 43,
        ServerGatewayTimeGap = 44,
        ServerGatewayNetworkLatency = 45,
        GatewayName = 50,
        GatewayAliasName = 51,
        GatewayToken = 52,
        GatewayType = 53,
        GatewayVersion = 54,
        GatewayConnectionId = 55,
        CurrentConnectionId = 56,
        SignalRClientType = 57,
        SpecificGatewayRequestID = 58,
        CommandID = 59,
        HouseNumber = 60,
        UserName = 61,
        UserToken = 62,
        EntityState = 63,
        CreatedTimeStamp = 64,
        ExceptionRefID = 100,
        ExceptionAllString = 101,
        ExceptionAllFriendlyMessages = 102,
        ExceptionRuleErrorLevel = 103,
        ExceptionMetaData = 104
    }

    public static class clsLogFieldsExtentions
    {
        /// <summary>Adds a log message field by its eLogFieldType (clsHelper_LogMessage.Fields is keyed by the field's number).</summary>
        public static bool TryAdd(this ConcurrentDictionary<int, string> prmFields, eLogFieldType prmField, string prmValue)
        {
            return prmFields.TryAdd((int)prmField, prmValue);
        }
    }
}
