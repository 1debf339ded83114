namespace Element.Common.Models
{
    /// <summary>
    /// This enum represents the data structure of Units Table entity in the dashboard data object.
    /// </summary>
    public enum DashboardUnitTypesFields
    {
        TableName,
        FieldKey,
        FieldUnityType
    }    
}
