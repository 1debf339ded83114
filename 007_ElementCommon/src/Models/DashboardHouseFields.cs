namespace Element.Common.Models
{
    /// <summary>
    /// This enum represents the data structure of House entity in the dashboard data object.
    /// </summary>   
    public enum DashboardHouseFields
    {
        CO2_Current,
        CO2_Target,
        CO2_HighAlarm,
        Humidity_Current,
        Humidity_Target,
        Humidity_HighAlarm,
        Temperature_Current,
        Temperature_Target,
        Temperature_LowAlarm,
        Temperature_HighAlarm,
        Water_Daily,
        Feed_Daily,
        Bird_Weight_Avg,
        Heaters_Total,
        Vent_CurrentLevel,
        Vent_IsTunnelMode,
        Silo_Current_1,
        Silo_LowAlarm_1,
        Silo_Max_1,
        Silo_Current_2,
        Silo_LowAlarm_2,
        Silo_Max_2,
        Silo_Current_3,
        Silo_LowAlarm_3,
        Silo_Max_3,
        Silo_Current_4,
        Silo_LowAlarm_4,
        Silo_Max_4,
        FCR_Current,        
        Pressure_Current,
        Pressure_Target,
        Pressure_LowAlarm,
        Pressure_HighAlarm,
        Mortality_InitiateBirds,
        Mortality_Total,
        Mortality_SitePercentage,
        Livablity_Percents,
        Growth_Day,
        Silo_Current_Total,
        Vent_Level_CFM,
        Vent_Level_Percents,
        Vent_Cycle
    }    
}
