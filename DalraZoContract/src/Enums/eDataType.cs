namespace DalraZo.Contract.Enums
{
    /// <summary>The kind of a command data value (clsResponse); the callers name no kind.</summary>
    public enum eDataType
    {
    }
}
