namespace Element.Common.Models
{
    public enum CommonTableType
    {
        MenuTable,
        SetPointTable,
    }
}
