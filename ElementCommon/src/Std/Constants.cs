/*
 * Names string keys shared across the code: bare table names, table-plus-field keys joined by an
 * underscore, and a few display fragments. Being public const, each value is copied into compiled
 * callers, so changing one needs those callers rebuilt.
 */
namespace Element.Common.Std
{
    public static class Constants
    {
        #region Curtain levels

        /// <summary>
        /// Field keys here follow table name, underscore, field name, so the CurtainLevels table
        /// with its CurtainFirst field gives CurtainLevels_CurtainFirst.
        /// </summary>
        public const string CURTAIN_LEVELS_CURTAIN_FIRST = "CurtainLevels_CurtainFirst";
        public const string CURTAIN_LEVELS_CURTAIN_SECOND = "CurtainLevels_CurtainSecond";
        public const string CURTAIN_LEVELS_INLET_FIRST = "CurtainLevels_InletFirst";
        public const string CURTAIN_LEVELS_INLET_SECOND = "CurtainLevels_InletSecond";
        public const string CURTAIN_LEVELS_INLET_DEVICE = "CurtainLevels_InletDevice";
        public const string CURTAIN_LEVELS_CURTAIN_DEVICE = "CurtainLevels_CurtainDevice";
        #endregion
        #region TimerDeSet
        
        public const string TIMERS_DE_SET_ENABLE_CYCLE_TIMER = "TimersDESet_EnableCycleTimer";
        public const string TIMERS_DE_SET_ENABLE_TEMPERATURE = "TimersDESet_EnableTemperature";       
        #endregion
        #region ActiveAlarms
        
        /// <summary>
        /// These keys start with the ActiveAlarms table name that ACTIVE_ALARMS_FOR_ALARM_RESET
        /// holds below.
        /// </summary>
        public const string ACTIVE_ALARMS_FOR_ALARM_RESET_ALARM_CODE = "ActiveAlarms_AlarmCode";
        public const string ACTIVE_ALARMS_FOR_ALARM_RESET_ALARM_STATE = "ActiveAlarms_AlarmState";
        public const string ACTIVE_ALARMS_FOR_ALARM_RESET_ALARM_TIME = "ActiveAlarms_AlarmTime";
        public const string ACTIVE_ALARMS_FOR_ALARM_RESET_ALARM_DATE = "ActiveAlarms_AlarmDate";
        #endregion
        #region HistoryAlarms
        
        /// <summary>
        /// Equal to the MDT_UnitTypes member names, so MDT_UnitTypes.UT_Date.ToString() yields the
        /// same text.
        /// </summary>
        public const string UT_DATE = "UT_Date";
        public const string UT_TIME = "UT_Time";
        public const string HISTORY_ALARMS_ALARM_NUM = "HistoryAlarms_AlarmNum";
        public const string ACTIVE_ALARMS_FOR_ALARM_RESET = "ActiveAlarms";
        #endregion
        #region CacheSignature
       
        public const string SECONDARY_CACHE_SIGNATURE = "CacheSignature_SecondaryCacheSignature";       
        #endregion
        #region Dashboard
       
        public const string PRIMARY_SIGNATURE = "DashBoard_PrimarySignature";        
        #endregion
        #region HistoryHeaters
        /// <summary>
        /// Keys under the HistoryHeaters table, whose bare name is HISTORY_HEATERS below.
        /// </summary>
        public const string HEAT_FIRST = "HistoryHeaters_HeatFirst";        
        public const string HEAT_SECOND = "HistoryHeaters_HeatSecond";        
        public const string HEAT_THIRD = "HistoryHeaters_HeatThird";       
        public const string HEAT_FORTH = "HistoryHeaters_HeatForth";      
        public const string HEAT_FIFTH = "HistoryHeaters_HeatFifth";        
        public const string HEAT_SIX = "HistoryHeaters_HeatSix";       
        public const string HEATSG_HEATERS = "HistoryHeaters_Heaters";        
        public const string HEATSG_HEATERSLAMP = "HistoryHeaters_HeatersLamp";        

        public const string HEATSG_ANALOGHEATERS = "HistoryHeaters_AnalogHeaters";
        #endregion

        /// <summary>
        /// HistoryEvent table keys; the bare table name is HISTORY_EVENT below.
        /// </summary>
        public const string HISTORY_EVENT_ID = "HistoryEvent_Event";        
        public const string HISTORY_EVENT_TABLE_ID = "HistoryEvent_TableID";        
        /// <summary>
        /// Alarm field keys use the plural HistoryAlarms prefix, while HISTORY_ALARM holds
        /// HistoryAlarm, so joining HISTORY_ALARM, an underscore and a field does not give these
        /// keys.
        /// </summary>
        public const string ALARM_ID = "HistoryAlarms_AlarmID";       
        public const string ALARM_Code = "HistoryAlarms_Code";       
        public const string HISTORY_ALARM = "HistoryAlarm";       
        public const string HISTORY_EVENT = "HistoryEvent";
        public const string HISTORY_HEATERS = "HistoryHeaters";
       
        public const string TIMERS = "Timers";       
        public const string HEATERS_MAXHEAT_TEMP_DIFF = "Heaters_MaxHeatTempDiff";        
        public const string HEATERS_MIN_OUTPUT = "Heaters_MinOutput";        
        public const string HEATERS_MAX_OUTPUT = "Heaters_MaxOutput";
        
        public const string DASHED_LINE = "------";
        public const string HEATERS_DEVICE = "Heaters_Device";        
        /// <summary>
        /// Prefix is TimersDE, not the Timers value of TIMERS, so this key is not TIMERS plus a
        /// field.
        /// </summary>
        public const string TIMERS_DEVICE = "TimersDE_Timer";        
        public const string HEATERS = "Heaters";        
        /// <summary>
        /// The trailing space matters: TIMER_PREFIXX + 3 gives Timer 3 with a space, while
        /// HEATER_PREFIXX + 3 gives Heater3.
        /// </summary>
        public const string TIMER_PREFIXX = "Timer ";        
        public const string HEATER_PREFIXX = "Heater";        
        public const string VENTLEVELS_FANSTEMPLATE = "VentLevels_FansTemplate";       
    }    
}
