/*
 * Turns packed history event values into language keys for display. BuildCustom takes each nonzero
 * numeric HistoryEvent_Event item and uses Mask to split it into an event number and an extra
 * parameter. It then replaces the value with the event's key from _HistoryEventDictionary. A
 * system event gets the extra parameter appended. A table update is rebuilt as a
 * LangKey_ParametersOnly_3 composite naming the table that _HistoryEventTableId gives for the
 * extra parameter.
 */
using Element.Common.Extensions;
using System;
using System.Collections.Generic;
using Base.Std.Logging;
using Element.Common.Interfaces;

namespace Element.Common.Models
{
    public class HistoryEventsSGData : RnblData
    {
        /// <summary>
        /// Language key per event number; an event number that is not a key leaves the item's raw
        /// value unchanged.
        /// </summary>
        private readonly Dictionary<HistoryEvent, string> _HistoryEventDictionary = new Dictionary<HistoryEvent, string>
        {
            {HistoryEvent.UNKNOW_EVENT, "PP_H_EventUnKnow"},
            {HistoryEvent.POWER_OFF, "PP_H_Event1"},
            {HistoryEvent.POWER_ON, "PP_H_Event2"},
            {HistoryEvent.COLD_START, "PP_H_Event3"},
            {HistoryEvent.RESET_ALARM, "PP_H_Event10"},
            {HistoryEvent.NEW_GROUP, "PP_H_Event9"},
            {HistoryEvent.CHANGE_SWITCH, "PP_H_Event8"},
            {HistoryEvent.LOAD_SETTINGS, "PP_H_Event7"},
            {HistoryEvent.EMPTY_HOUSE, "PP_H_Event53"},
            {HistoryEvent.FULL_HOUSE, "PP_H_Event52"},
            {HistoryEvent.TABLE_UPDATE, "HistoryEventsEvent_TableChg"},
            {HistoryEvent.SYSTEM_EVENT, "TableName_SystemEvents"}
        };
        /// <summary>
        /// Language keys for updated tables, keyed by the extra parameter of a table-update event;
        /// the keys have gaps, so a value such as 12 has no entry.
        /// </summary>
        private readonly Dictionary<int, string> _HistoryEventTableId = new Dictionary<int, string>
        {
            {3 ,"LangKey_AlarmReset"},
            {10 ,"PP_MainMenu_TemperatureCurve"},
            {11 ,"PP_SetPoint_TemperatureCurve_Header"},
            {13 ,"PP_H_EventMinMaxLevels"},
            {14 ,"PP_H_EventMinMaxLevelsSettings"},
            {15 ,"PP_Humidity"},
            {16 ,"LangKey_StaticPressure"},
            {17 ,"PP_H_EventPressureSettings"},
            {18 ,"PP_Fogger"},
            {19 ,"PP_Cooling"},
            {20 ,"PP_H_EventCoolingSettings"},
            {21 ,"PP_H_EventFoggerSettings"},
            {22 ,"Light"},
            {23 ,"Feeder"},
            {24 ,"Heaters"},
            {25 ,"Timers"},
            {26 ,"Extra_System"},
            {27 ,"PP_MainMenu_AlarmSettings"},
            {28 ,"PP_AnimalInventory"},
            {29 ,"AP_Comparison_Screen_Flock"},
            {34 ,"TableName_RelayLayout"},
            {35 ,"PP_H_EventAnalogInSettings"},
            {36 ,"PP_H_EventDigitalInSettings"},
            {37 ,"PP_H_EventAnalogOutSettings"},
            {38 ,"FanCapacity Table"},
            {39 ,"PP_H_EventCurtainsSetup"},
            {40 ,"PP_H_EventCurtainsSetupSettings"},
            {41 ,"Menu_Item_52"},
            {42 ,"LangKey_CurtainLevels"},
            {43 ,"Stir_Fans"},
            {44 ,"PP_SetPoint_LevelsOfVent_VentLevel_Header"},
            {45 ,"PP_H_EventVariableFansSettings"},
            {46 ,"PP_H_EventVarSpeedLevels"},
            {47 ,"PP_H_EventSensorDef"},
            {50 ,"PP_H_EventSystemClock"},
            {51 ,"PP_MainMenu_GeneralSettings"},
            {70 ,"PP_H_EventVarFanLevelsSet"}

        };

        protected override void BuildCustom(RnblDataTable table)
        {

            IRnblLoggerService logger = Element.Common.Std.Services.RnblServiceLocator.Instance.GetLogger();

            table.ForEach(item =>
            {
                if (item.ParameterKeyName != "HistoryEvent_Event") return;
                // The whole value must parse as an int before Mask is applied, and a value of 0
                // means no event, so the item is left as it is.
                if (!int.TryParse(item.ParameterValue, out int eventAsInt) || eventAsInt == 0) return;

                //Get low order word (0-7) for the Event and high order word (8-15) for the extra parameter
                int Event = item.ParameterValue.Mask("0-7");

                if (!_HistoryEventDictionary.ContainsKey((HistoryEvent)Event)) return;
                // The extra parameter, used only by system and table-update events.
                int ThreeByte = item.ParameterValue.Mask("8-15");

                item.ParameterValue = _HistoryEventDictionary[(HistoryEvent)Event];
                try
                {
                    //if the event is a system event, we need to add the extra parameter to the description
                    if (Event == (int)HistoryEvent.SYSTEM_EVENT)
                    {
                        // For example, an extra parameter of 2 gives "TableName_SystemEvents 2".
                        item.ParameterValue = item.ParameterValue + " " + ThreeByte;
                    }
                    //Change the description to be the name of the table that was updated
                    if (Event == (int)HistoryEvent.TABLE_UPDATE)
                    {
                        // For example, an extra parameter of 11 gives
                        // "LangKey_ParametersOnly_3||$AP_Button_Table||$PP_SetPoint_TemperatureCurve_Header||$PP_Update".
                        // An extra parameter that is not a key throws KeyNotFoundException, which
                        // is caught below, so the value stays "HistoryEventsEvent_TableChg".
                        string s = "LangKey_ParametersOnly_3||$AP_Button_Table||$" + _HistoryEventTableId[ThreeByte] + "||$PP_Update";
                        item.ParameterValue = s;
                    }   
                }
                catch (Exception e)
                {
                    // The error is logged and the walk goes on with the next item.
                    logger.Error("Error in HistoryEventsData function " + e.Message);
                }
            });
        }
    }
}
