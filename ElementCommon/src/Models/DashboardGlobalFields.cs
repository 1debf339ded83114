namespace Element.Common.Models
{
    /// <summary>
    /// This enum represents the data structure of Global entity in the dashboard data object.
    /// </summary>   
    public enum DashboardGlobalFields
    {
        Mortality_InitiateBirds,
        Mortality_Total,
        Mortality_MortalityPercentage,
        Mortality_Catched,
        Mortality_WeeklyPct
    }    
}
