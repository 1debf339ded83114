namespace DalraZo.Contract.Enums
{
    public enum eCheckLoginResultCode
    {
        Ok = 0,
        UserAndPasswordNotFound,
        UserSuspended,
        InvalidInput,
        CheckFailed,
        GeneralError,

        Success = Ok,
        RESULT_OK = Ok,
        Error = GeneralError
    }
}
