using System;

namespace LorviNor.WebSite.BL
{
    /// <summary>
    /// Contains Log related constants and values
    /// </summary>
    public enum eLogFieldType
    {
        //Core
        ProcessName = 0, //eLogFieldType.ProcessName		ProcessName
        TimeStamp = 1, //eLogFieldType.TimeStamp			TimeStamp
        MessageType = 2, //eLogFieldType.MessageType		MessageType
        AppID = 3, //eLogFieldType.AppID				ApplicationId
        AppVersion = 4, //eLogFieldType.AppVersion			ApplicationVersion
        MachineID = 5, //eLogFieldType.MachineID			MachineID
        LoggedinUser = 6, //eLogFieldType.LoggedinUser		LoggedinUser
        VirtualMemoryUsage = 7, //eLogFieldType.VirtualMemoryUsage	VirtualMemoryUsage
        PhysicalMemoryUsage = 8, //eLogFieldType.PhysicalMemoryUsage	PhysicalMemoryUsage
        AppMemoryUsage = 9, //eLogFieldType.AppMemoryUsage		AppMemoryUsage

        //log MSGs (from eLogMessageType)
        ErrorType = 10,
        ServiceName = 11,
        InfoMessage = 12, //eLogFieldType.InfoMessage
        ErrorCode = 13,
        Url = 14,
        UrlReferer = 15,
        FriendlyMessage = 16, //eLogFieldType.FriendlyMessage
        ManagedThreadId = 17,
        Message = 18,

        LogActionTypeID = 20, //eLogFieldType.LogActionTypeID
        LogActionTypeStr = 21, //eLogFieldType.LogActionTypeStr

        HfFreq = 30, //eLogFieldType.HfFreq
        HfTimeStamp = 31,

        UTCTimeStamp = 41,//eLogFieldType.UTCTimeStamp
        ServerTimeStamp = 42,//eLogFieldType.ServerTimeStamp
        StepNumber = 43,
        ServerGatewayTimeGapInMs = 44,
        ServerGatewayNetworkLatencyInMs = 45,

        //Exceptions sub fields
        ExceptionRefID = 100,//eLogFieldType.ExceptionRefID
        ExceptionAllString = 101,//eLogFieldType.ExceptionAllString
        ExceptionAllFriendlyMessages = 102,//eLogFieldType.ExceptionAllFriendlyMessages
        ExceptionRuleErrorLevel = 103,//eLogFieldType.ExceptionRuleErrorLevel
        ExceptionMetaData = 104,//eLogFieldType.ExceptionMetaData

    }
}
