/*
 * Builds the text of a notification for one controller, or for the communicator itself, with the
 * farm name, a controller header, a time, and a body. The body grows through AddText, through the
 * + operator that nests another message's full text, or through the Build methods. Those methods
 * turn queued alarm records into language-table text and fill each '#' placeholder. The farm name
 * is read once, when the message is constructed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>
    /// Intended to transport messages from one layer to another
    /// For example, some layers produce messages and sending it to GUI
    /// </summary>
    public class GeneralMessage
    {
        private readonly string _universalId;
        private readonly string _time;
        private readonly string _title;
        /// <summary>
        /// Stays "Unknown" when no farm-name object can be created.
        /// </summary>
        private readonly string _farmName = "Unknown";

        private string Data = String.Empty;
        /// <summary>
        /// Alarms queued by AddAlarm and turned into text only when a Build method runs.
        /// </summary>
        private List<RawAlarmRecord> aIDsAndAttribute = new List<RawAlarmRecord>();

        public GeneralMessage(string universalId, string time, string title)
        {
            var farm = ObjectFactory.CreateType<DBFarmName>();
            if (farm != null) _farmName = farm.FarmName;
            _universalId = universalId;
            _time = time;
            _title = title;
        }


        public string MessageString
        {
            get
            {
                var message = _title + Environment.NewLine;
                message += "Header_Farm: " + _farmName + Environment.NewLine;

                // A universal ID of "0" marks a message from the communicator itself, so the
                // header names no controller.
                if (_universalId != "0")
                {
                    message += "Header_Controller: " + _universalId + Environment.NewLine;
                }
                else
                {
                    message += "Header_Communicator: " + Environment.NewLine;
                }
                message += _time + Environment.NewLine;
                return message + Environment.NewLine + Data + Environment.NewLine;
            }
        }

        /// <summary>
        /// Changes and returns the left message: the right message's whole text, headers included,
        /// is appended to its body, so a += b grows a in place.
        /// </summary>
        public static GeneralMessage operator +(GeneralMessage oldMessage, GeneralMessage newMessage)
        {
            oldMessage.Data = oldMessage.Data + newMessage.MessageString + Environment.NewLine;
            return oldMessage;
        }

        public void AddText(string text)
        {
            Data = Data + text + Environment.NewLine;
        }

        public void AddAlarm(RawAlarmRecord AlarmRecord)
        {
            aIDsAndAttribute.Add(AlarmRecord);
        }

        /// <summary>
        /// Adds one line per queued alarm, taking text from column nColPostion of the alarm's
        /// language row and falling back to column 2 when that cell is empty, null, "NULL" or a
        /// pair of quotes. Always returns true.
        /// </summary>
        public bool BuildStringByIDs(int nColPostion)
        {
            foreach (var oneAlarm in aIDsAndAttribute)
            {
                string temp = String.Empty;
                var row = LanguageTextDataTable.GetRowByAlarmNumber(oneAlarm.Type);
                if (row == null)
                {
                    // A type missing from the language table still adds a line, so each queued
                    // alarm adds exactly one line.
                    ErrorHandler.ErrorMessage("ERROR translating string for messages id " + oneAlarm.Type + " alarm not exist in table");
                    temp = "Unknown Alarm received";
                    AddText(temp);
                    continue;
                }

                var text = (string)row.ItemArray[nColPostion];

                if (text == String.Empty || text == null || text == "NULL" || text == "\"\"")
                {
                    text = (string)row.ItemArray[2];
                }
                if (text.Contains('#'))
                {
                    // For type 173 the attribute is a controller ID; '#' becomes that house's name
                    // without "House_", so "House_A" gives "A", or the number itself when no house
                    // matches.
                    if (oneAlarm.Type == 173)
                    {
                        var house = DbHouseStaticMethods.GetHouseByControllerID(ObjectFactory.CreateType<DbHouses>(), (int)oneAlarm.Attribute);
                        if (house != null)
                        {
                            var houseName = house.Name;
                            houseName = houseName.Replace("House_", "");
                            text = text.Replace('#'.ToString(), houseName);
                        }
                        else
                            text = text.Replace('#'.ToString(), oneAlarm.Attribute.ToString());
                    }
                    else if (oneAlarm.Type == 195)
                    { // DI text
                        // For type 195 the attribute is a digital input number; '#' becomes its
                        // configured name, or the number when none is set.
                        string nameOfDI = DigitalInputHolder.GetTextByDINumber(oneAlarm.Attribute);
                        if (string.IsNullOrEmpty(nameOfDI))
                        {
                            nameOfDI = oneAlarm.Attribute.ToString();
                        }
                        text = text.Replace('#'.ToString(), nameOfDI);
                    }
                    else
                        text = text.Replace('#'.ToString(), oneAlarm.Attribute.ToString());

                }
                temp = text;
                AddText(temp);
            }
            return true;
        }

        /// <summary>
        /// Reads the alarms queued on the argument but appends to this message's body: each
        /// description in column 2 ends with "." and no line break, and the result is the whole
        /// body, including anything added before.
        /// </summary>
        public string BuildStringForController(GeneralMessage MessageDetails)
        {
            // Fixed at column 2, the same column the fallback uses.
            int nLanguageCollPosition = 2;

            string DesText = String.Empty;
            foreach (var oneAlarm in MessageDetails.aIDsAndAttribute)
            {
                DesText = String.Empty;
                var row = LanguageTextDataTable.GetRowByAlarmNumber(oneAlarm.Type);
                if (row == null)
                {
                    ErrorHandler.ErrorMessage(
                        "ERROR translating string for messages id od alarm not wxist in table");
                    DesText = "Unknown Alarm received";
                }
                else
                {
                    string strDescription = (string)row.ItemArray[nLanguageCollPosition];

                    if (strDescription == String.Empty || strDescription == null || strDescription == "NULL")
                    {
                        strDescription = (string)row.ItemArray[2];
                    }

                    if (strDescription.Contains('#'))  // = "#"
                    {
                        if (oneAlarm.Type == 173)
                        {
                            var house = DbHouseStaticMethods.GetHouseByControllerID(ObjectFactory.CreateType<DbHouses>(), (int)oneAlarm.Attribute);
                            if (house != null)
                            {
                                var houseName = house.Name;
                                houseName = houseName.Replace("House_", "");
                                strDescription = strDescription.Replace('#'.ToString(), houseName);
                            }
                            else
                                strDescription = strDescription.Replace('#'.ToString(), oneAlarm.Attribute.ToString());
                        }
                        else if (oneAlarm.Type == 195)
                        { // DI text
                            string nameOfDI = DigitalInputHolder.GetTextByDINumber(oneAlarm.Attribute);
                            if (string.IsNullOrEmpty(nameOfDI))
                            {
                                nameOfDI = oneAlarm.Attribute.ToString();
                            }

                            strDescription = strDescription.Replace('#'.ToString(), nameOfDI);
                        }
                        else
                            strDescription = strDescription.Replace('#'.ToString(), oneAlarm.Attribute.ToString());
                    }
                    DesText = strDescription;
                }
                Data += DesText;
                Data += ".";
            }

            return Data;
        }

    }
}
