/*
 * Holds one indicator's data for a web response: text and numeric forms of the current, target,
 * alarm and maximum values, plus ventilation and heater details and the alarm flags.
 * OutOfLimitValue uses the numeric current value and the alarm flags to report how far the reading
 * lies past an active limit, and DicSubData nests further indicators by key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DalraZo.Contract;




namespace DalraZo.Core
{
    public class clsResponseWebIndicatorData
    {
        public double CurrentNumericValue { get; set; }
        public string CurrentValue { get; set; }
        public string TargetValue { get; set; }
        public double TargetNumericValue { get; set; }
        public string LowAlarmValue { get; set; }
        public double LowAlarmNumericValue { get; set; }
        public string HighAlarmValue { get; set; }
        public double HighAlarmNumericValue { get; set; }
        public string UnitsStr { get; set; }
        public double MaxNumericValue { get; set; }
        public string MaxValue { get; set; }
        public bool VentLevel_IsTunnelMode { get; set; }
        public double VentLevelCFMNumericValue { get; set; }
        public string VentLevelCFM { get; set; }
        public double VentLevelPercent { get; set; }
        public string VentCycle { get; set; }
        public string HeatersTotal { get; set; }
        public bool IsLowAlarmActive { get; set; }
        public bool IsHighAlarmActive { get; set; }

        /// <summary>
        /// measured in the Same units os the Current value
        /// </summary>
        public double OutOfLimitValue
        {
            get
            {
                double dRetVal = 0;

                // A current value equal to C_IgnoredValue returns 0, so that reading never counts
                // as out of limits.
                if (CurrentNumericValue != clsMngStat_UnitsConverter.C_IgnoredValue)
                {
                    if (IsLowAlarmActive)
                    {
                        // Starting from 0 and taking Math.Max keeps the result from going
                        // negative, for example low alarm 10 and current 7 gives 3, while current
                        // 12 stays 0.
                        dRetVal = Math.Max(LowAlarmNumericValue - CurrentNumericValue, dRetVal);
                    }

                    if (IsHighAlarmActive)
                    {
                        // When both alarms are active, the larger excess is returned.
                        dRetVal = Math.Max(CurrentNumericValue - HighAlarmNumericValue, dRetVal);
                    }
                }

                return dRetVal;
            }
        }

        public Dictionary<string, clsResponseWebIndicatorData> DicSubData { get; set; }

        public clsResponseWebIndicatorData()
        {
            IsLowAlarmActive = false;
            IsHighAlarmActive = false;
            // Starts empty, so sub-indicators can be added without a null check.
            DicSubData = new Dictionary<string, clsResponseWebIndicatorData>();
        }
    }
}
