namespace DalraZo.Contract.VelvonoUsers.Enums
{
    public enum eAccessType
    {
        None = 0,
        Admin,
        ReadWrite,
        ReadOnly,
        NotAuthorized,
        Inherit,
        Displayer,
        General,
        Guest,
        OwnerAccount,
        RNBLReader,
        System,
        otherGatawayUser,
        Unknown
    }

    public enum eActivationResponseType
    {
        Ignore = 0,
        Accept = 1,
        Reject = 2
    }
}
