namespace DalraZo.Contract.Enums
{
    public enum eSaveCommndDataResult
    {
        None = 0,
        Success = 1,
        Failed = 2,
        Timeout = 3
    }
}
