/*
 * Turns history event numbers into English event text and adds the source table to table-update
 * and system events. BeforeRnblTableInit groups the raw response by row Id and fills
 * _ItemsDictionary for each row. The entry is the table name for the row's HistoryEvent_TableID
 * value or, for a system event, the raw ID string. BuildCustom then replaces each
 * HistoryEvent_Event value with its name from _HistoryEventDictionary and looks up
 * _ItemsDictionary by the item's Id. This lookup only works if the item Ids match the raw row Ids
 * and the dictionary was filled first; a missing entry is caught and logged, leaving the plain
 * event name.
 */
using Element.Common.Extensions;
using System;
using System.Collections.Generic;
using Base.Std.Logging;
using Element.Common.Interfaces;
using System.Linq;
using Element.Common.Std.Services;

namespace Element.Common.Models
{
    public class HistoryEventsData : RnblData
    {
        /// <summary>
        /// English text per event number; BuildCustom leaves numbers that are not keys with their
        /// raw value.
        /// </summary>
        private readonly Dictionary<HistoryEvent, string> _HistoryEventDictionary = new Dictionary<HistoryEvent, string>
        {
            {HistoryEvent.UNKNOW_EVENT, "UnKnow Event"},
            {HistoryEvent.POWER_OFF, "Power Off"},
            {HistoryEvent.POWER_ON, "Power On"},
            {HistoryEvent.COLD_START, "Cold Start"},
            {HistoryEvent.RESET_ALARM, "Reset Alarm"},
            {HistoryEvent.NEW_GROUP, "New Group"},
            {HistoryEvent.CHANGE_SWITCH, "Change Switch"},
            {HistoryEvent.LOAD_SETTINGS, "Load Settings"},
            {HistoryEvent.EMPTY_HOUSE, "Empty House"},
            {HistoryEvent.FULL_HOUSE, "Full House"},
            { HistoryEvent.TABLE_UPDATE, "Table Update"},
            { HistoryEvent.SYSTEM_EVENT, "System Event"}
        };
        /// <summary>
        /// Table names keyed by the HistoryEvent_TableID value; an ID outside 0 to 44 gets no
        /// _ItemsDictionary entry, even for a system event.
        /// </summary>
        private readonly Dictionary<int, string> _HistoryEventTableId = new Dictionary<int, string>
        {
            {0 ,"Control"}, 
            {1 ,"Management"},
            {2 ,"History"},
            {3 ,"System"},
            {4 ,"Levels of Ventilation"},
            {5 ,"Calibration"},
            {6 ,"Installation"},
            {7 ,"General"},
            {8 ,"Levels"},
            {9 ,"Calibration"},
            {10 ,"Installation"},
            {11 ,"Temperature Curve"},
            {12 ,"Min-Max Levels"},
            {13 ,"Humidity"},
            {14 ,"Static Pressure"},
            {15 ,"Heaters"},
            {16 ,"Cooling"},
            {17 ,"Timers"},
            {18 ,"Alarm Reset"},
            {19 ,"Group Settings"},
            {20 ,"Alarm Settings"},
            {21 ,"Animal Weight"},
            {22 ,"By Weight Hot Key"},
            {23 ,"Current Sensor"},
            {24 ,"Save Settings"},
            {25 ,"Load Settings"},
            {26 ,"Temperature"},
            {27 ,"Water"},
            {28 ,"Alarms"},
            {29 ,"Events"},
            {30 ,"Ventilation Levels"},
            {31 ,"Inlet & Curtain Levels"},
            {32 ,"Temperature & Humidity"},
            {33 ,"Inlets & Curtains"},
            {34 ,"Relays"},
            {35 ,"Analog Sensors"},
            {36 ,"Digital Sensors"},
            {37 ,"Analog Output"},
            {38 ,"Triac"},
            {39 ,"Temperature Definition"},
            {40 ,"Temperature Defenition Hot Key"},
            {41 ,"Inlet & Curtain Setup"},
            {42 ,"Fan Air Capacity"},
            {43 ,"General Settings"},
            {44 ,"About"}
        };
        //Dictionary to build the updated table id in the events table
        private readonly Dictionary<int, string> _ItemsDictionary = new Dictionary<int, string>();


        protected override void BeforeRnblTableInit(HalResponseTable table)
        {

            IRnblLoggerService logger = Element.Common.Std.Services.RnblServiceLocator.Instance.GetLogger();

            try
            {
                //Group HalDataItem by row id, for each row we fill fields id and event value
                var result = from r in table.Rows
                    group r by r.Id
                    into g
                    select new {RowId = g.Key, Rows = g.ToList()};


                foreach (var row in result)
                {
                    // SingleOrDefault throws if a row has two fields with the same name, and the
                    // outer catch then logs it and skips every row not yet processed.
                    var idField = row.Rows.SingleOrDefault(x => x.Name == "HistoryEvent_TableID");
                    var EventField = row.Rows.SingleOrDefault(x => x.Name == "HistoryEvent_Event");

                    if (idField?.Value == null)
                    {
                        logger.Error("HistoryEvent_TableID field is null");
                        continue;
                    }

                    if (!int.TryParse(idField.Value, out int idAsInt))
                    {
                        logger.Error("could not parse HistoryEvent_TableID to int");
                        continue;
                    }

                    if (_HistoryEventTableId.ContainsKey(idAsInt))
                    {
                        // For a system event the raw ID string is stored instead of a name,
                        // because BuildCustom turns it into a number. A missing or unparsable
                        // Event field falls through to the name lookup.
                        if (int.TryParse(EventField?.Value, out int eventAsInt) && eventAsInt == (int)HistoryEvent.SYSTEM_EVENT)
                        {
                            _ItemsDictionary.Add(row.RowId, idField?.Value);
                            continue;
                        }
                        string item = _HistoryEventTableId[idAsInt];
                        // For example TableID 11 stores "Temperature Curve", which BuildCustom
                        // later shows as "Table Temperature Curve Update".
                        _ItemsDictionary.Add(row.RowId, item);
                    }
                    else
                    {
                        logger.Error("HistoryEvent_TableID name is not in dictionary");
                    }

                }
            }
            catch (Exception e)
            {
                logger.Error(e.Message);
            }
        }

        protected override void BuildCustom(RnblDataTable table)
        {

            IRnblLoggerService logger = Element.Common.Std.Services.RnblServiceLocator.Instance.GetLogger();

            table.ForEach(item =>
            {
                if (item.ParameterKeyName != "HistoryEvent_Event") return;

                //Get value for the HistoryEvent_Event item and verify that the event number is a correct HistoryEvent object that we have in the dictionary
                if (!short.TryParse(item.ParameterValue, out short eventNumber)) return;
                // Only numbers that parse as a short and are keys of the dictionary are rewritten;
                // any other value stays as it came.
                if (!_HistoryEventDictionary.ContainsKey((HistoryEvent)eventNumber)) return;

                item.ParameterValue = _HistoryEventDictionary[(HistoryEvent)eventNumber];
                try
                {
                    //if the event is a system event we need to add its number to the description
                    if (eventNumber == (int)HistoryEvent.SYSTEM_EVENT)
                    {
                        // The stored ID is shown one higher, so a system event with TableID 3
                        // becomes "System Event 4". A missing entry or a non-numeric string throws
                        // here and is caught below.
                        item.ParameterValue = item.ParameterValue + " " + (int.Parse(_ItemsDictionary[item.Id]) + 1);
                    }
                    //Add the name of the updated table to the event description
                    if (eventNumber == (int)HistoryEvent.TABLE_UPDATE)
                    {
                        // Replace finds its target because the value was just set to "Table
                        // Update" for this event.
                        item.ParameterValue = item.ParameterValue.Replace("Table Update", "Table " + _ItemsDictionary[item.Id] + " Update");
                    }
                }
                catch (Exception e)
                {
                    logger.Error("Error in HistoryEventsData function " + e.Message);
                }
            });
        }
    }
}
