/*
 * Rewrites raw history alarm rows into display text in two passes over the table. The first pass
 * walks the HistoryAlarms_AlarmID items in order and numbers them from 1. For each nonzero value
 * it records the masked alarm number in codeDictionary under that number and replaces the value
 * with the metadata description. When the description holds a %d marker, that description is
 * wrapped as a LangKey_ParametersOnly_3 composite. The second pass numbers the HistoryAlarms_Code
 * items the same way and copies in the recorded alarm number, so the nth Code item pairs with the
 * nth AlarmID item.
 */
using System.Linq;
using Element.Common.Extensions;
using Base.Std.Logging;
using System;
using System.Collections.Generic;
using Element.Common.Interfaces;

namespace Element.Common.Models
{
    public class HistoryAlarmsData : RnblData
    {
        /// <summary>
        /// Maps the position of an AlarmID item to its masked alarm number as text; filled by the
        /// first pass and read by the second.
        /// </summary>
        private Dictionary<int, string> codeDictionary = new Dictionary<int, string>();

        protected override void BuildCustom(RnblDataTable table)
        {
            IMetaDataService metadata = Element.Common.Std.Services.RnblServiceLocator.Instance.GetMetaDataService();
            var historyAlarmDictionary = metadata.AlarmEnumToStringDictionary;

            //Modify the alarm descriptions
            int historyAlarmsCodeId = 0;
            table.ForEach(item =>
            {
                if (item.ParameterKeyName != "HistoryAlarms_AlarmID") return;

                // The position advances before the zero check, so a zero alarm still uses up a
                // position and its Code item later keeps its own value.
                historyAlarmsCodeId++;
                if (int.Parse(item.ParameterValue) == 0) return;

                //Get low order word (0-7) for the alarm enum and high order word (8-15) for the additional parameter
                int alarmEnum = item.ParameterValue.Mask("0-7");
                // Stored before the metadata lookup, so an alarm number with no description still
                // reaches its Code item.
                codeDictionary.Add(historyAlarmsCodeId, alarmEnum.ToString());

                if (!historyAlarmDictionary.ContainsKey((AlarmId)alarmEnum)) return;
                int extraParameter = item.ParameterValue.Mask("8-15");
                item.ParameterValue = historyAlarmDictionary[(AlarmId)alarmEnum];


                //For alarms with %d at the end which description is continue with other language key, we need to modify the description
                if (item.ParameterValue.Contains("%dFailure"))
                {
                    string s = "LangKey_ParametersOnly_3||$" + historyAlarmDictionary[(AlarmId)alarmEnum] + "||$LangKey_Failure";
                    item.ParameterValue = s;
                }
                else if (item.ParameterValue.Contains("%dDefinedError") && extraParameter != 0)
                {
                    string s = "LangKey_ParametersOnly_3||$" + historyAlarmDictionary[(AlarmId)alarmEnum] + "||" + extraParameter + "||$LangKey_DefinedError";
                    item.ParameterValue = s;
                }
                else if (item.ParameterValue.Contains("%dCardFailure") && extraParameter != 0)
                {
                    string s = "LangKey_ParametersOnly_3||$" + historyAlarmDictionary[(AlarmId)alarmEnum] + "||" + extraParameter + "||$LangKey_CardFailure";
                    item.ParameterValue = s;
                }
                else if (item.ParameterValue.Contains("%dCommunicationFail") && extraParameter != 0)
                {
                    string s = "LangKey_ParametersOnly_3||$" + historyAlarmDictionary[(AlarmId)alarmEnum] + "||" + extraParameter + "||$LangKey_CommunicationFail";
                    item.ParameterValue = s;
                }
                else if (item.ParameterValue.Contains("%dActivated") && extraParameter != 0)
                {
                    string s = "LangKey_ParametersOnly_3||$" + historyAlarmDictionary[(AlarmId)alarmEnum] + "||" + extraParameter + "||$LangKey_Activated";
                    item.ParameterValue = s;
                }
                else if (item.ParameterValue.Contains("%d") && extraParameter != 0)
                {
                    string s = "LangKey_ParametersOnly_3||$" + historyAlarmDictionary[(AlarmId)alarmEnum] + "||" + extraParameter + "||$LangKey_Activated";
                    item.ParameterValue = s;
                }
                else if (item.ParameterValue.Contains("Sensor") && extraParameter != 0)
                {
                    string s = "LangKey_ParametersOnly_3||$" + historyAlarmDictionary[(AlarmId)alarmEnum] + "||" + extraParameter + "||$LangKey_Failure";
                    item.ParameterValue = s;
                }
            });

            // Reset so the Code items are numbered from 1, exactly like the AlarmID items.
            historyAlarmsCodeId = 0;
            table.ForEach(item =>
            {
                if (item.ParameterKeyName != "HistoryAlarms_Code") return;

                historyAlarmsCodeId++;
                // A Code item whose position was never recorded, because its alarm was zero or
                // there were fewer AlarmID items, keeps its value.
                if (codeDictionary.ContainsKey(historyAlarmsCodeId))
                    item.ParameterValue = codeDictionary[historyAlarmsCodeId];
            });
        }
    }
}
