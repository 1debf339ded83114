namespace CommunicatorII
{
    /// <summary>Alarm types of the communicator itself.</summary>
    public enum EnumTypes
    {
        DF_P_FAILED = 174 // phone line fault
    }

    /// <summary>HousesTable.Status.</summary>
    public enum HouseStatuses
    {
        isDisconnected = 0,
        isConnected = 1
    }
}
