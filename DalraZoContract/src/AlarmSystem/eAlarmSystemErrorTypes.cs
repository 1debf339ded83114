namespace DalraZo.Contract.AlarmSystem.Enums
{
    public enum eAlarmSystemErrorTypes
    {
        None = 0,
        UnknownError,
        NODataReceived,
        ErrorHandlingRequest,
        RequestNotInParsingList,
        CommunicatorInternalError,
        CommunicatorTestCommPortError,
        Server_Gateway_Not_Registered,
        Server_Input_Is_Null_Or_Invalid
    }

    /// <summary>How a contact is told of an alarm.</summary>
    public enum eAlarmNotificationTypes
    {
        SystemPhoneCall = 1,
        TextMessage,
        Email,
        PushNotification
    }
}
