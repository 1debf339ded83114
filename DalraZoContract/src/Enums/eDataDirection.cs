namespace DalraZo.Contract.Enums
{
    /// <summary>Which way a value goes: from the controller to the user, or from the user to the controller.</summary>
    public enum eDataDirection
    {
        ToUser = 0,
        ToController = 1,
        FromSourceToDestinastion = 2,

        ControllerToUser = ToUser,
        FromController = ToUser
    }
}
