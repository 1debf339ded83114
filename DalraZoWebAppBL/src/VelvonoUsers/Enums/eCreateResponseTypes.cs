namespace DalraZo.Contract.VelvonoUsers.Enums
{
    /// <summary>Result of the user engine's CreateAccount.</summary>
    public enum eCreateAccountResponseType
    {
        Created,
        AccountExists,
    }

    /// <summary>Result of the user engine's CreateWebUser.</summary>
    public enum eCreateUserResponseType
    {
        Created,
        UserExists,
    }

    /// <summary>The system the user settings belong to (clsUserManagementSettings.SystemType); no caller reads a value.</summary>
    public enum eSystemType
    {
    }
}
