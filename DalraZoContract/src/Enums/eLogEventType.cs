namespace DalraZo.Contract.Enums
{
    /// <summary>The general event types that group the eLogActionType actions (their EventTypeID).</summary>
    public enum eLogEventType
    {
        [LogEventTypeMetadata(EventTypeName = "General", OrderID = 0)]
        General = 0,
        [LogEventTypeMetadata(EventTypeName = "Login", OrderID = 1)]
        Login = 1,
        [LogEventTypeMetadata(EventTypeName = "Logout", OrderID = 2)]
        Logout = 2,
        [LogEventTypeMetadata(EventTypeName = "Gateway Connected", OrderID = 3)]
        GatewayConnected = 3,
        [LogEventTypeMetadata(EventTypeName = "Gateway Disconnected", OrderID = 4)]
        GatewayDisconnected = 4,
        [LogEventTypeMetadata(EventTypeName = "Gateway", OrderID = 5)]
        Gateway = 5,
        [LogEventTypeMetadata(EventTypeName = "Web", OrderID = 6)]
        Web = 6,
        [LogEventTypeMetadata(EventTypeName = "Farm Users", OrderID = 7)]
        FarmUsers = 7,
        [LogEventTypeMetadata(EventTypeName = "Controller Requests", OrderID = 9)]
        ControllerRequests = 9,
        [LogEventTypeMetadata(EventTypeName = "Notifications", OrderID = 10)]
        Notifications = 10,
        [LogEventTypeMetadata(EventTypeName = "Save", OrderID = 11)]
        Save = 11
    }
}
