/*
 * Gathers alarms into m_Messages, a collection keyed by a house or controller identifier, where
 * each GeneralMessage holds alarm records or free text. Alarms come in through the two Add
 * overloads and AddGeneratorAlarm. Processed records are keyed by universal id, active-alarm rows
 * get a key looked up in the house table, and generator text goes under key "0".
 * TranslateAndSendMessages builds every entry for the operator's language, joins them with
 * GetString, translates the result and passes it to AsyncConectorJob.
 * BuildMessagesDividedToControllers instead returns one built string per key.
 */
#region USING_DIRECTIVES

using System;
using System.Collections.Generic;

#endregion

namespace CommunicatorII
{
    public class AlarmsMessages : MainFlowMessages
    {
        //**********************************************************************
        public AlarmsMessages()
        {
            // Each GeneralMessage created by this class receives this Title.
            Title = "Header_Alarms";
        }
        //**********************************************************************
        public void TranslateAndSendMessages(OperatorsTable CurrentOperator, bool bIsSendEmail)
        {
            // The column index chosen by the operator's language selects which translation column
            // each entry uses when its IDs are turned into text.
            int nColPosition = ClassHeaderTranslations.GetColPositionByOperatorLanguage(CurrentOperator.Language);

            foreach (KeyValuePair<string /*HouseId*/ , GeneralMessage> generalMessage in m_Messages)
            {
                // Every entry must be built here before GetString is called below, since GetString
                // combines the built texts.
                generalMessage.Value.BuildStringByIDs(nColPosition);
            }

            string strMessageContent = GetString();

            // When no entry produced text, nothing is translated or sent.
            if (String.IsNullOrEmpty(strMessageContent))
            {
                CommunicatorIICommon.ErrorHandler.DebugMessage("Message is empty nothing to send..", "TranslateAndSendMessages");
                return;
            }

            int _nColPosition = ClassHeaderTranslations.GetColPositionByOperatorLanguage(CurrentOperator.Language);
            // A failed translation is only logged, so the message is still sent with whatever text
            // strMessageContent holds.
            if (!ClassHeaderTranslations.TranslateMessageByLanguageText(ref strMessageContent, _nColPosition))
                CommunicatorIICommon.ErrorHandler.ErrorMessage("Error translating the text message.", "TranslateAndSendMessages");

            CommunicatorIICommon.ErrorHandler.DebugMessage("Sending Alarm message -->> " + strMessageContent, "TranslateAndSendMessages");
            AsyncConectorJob.SendTranslatedMessage(CurrentOperator, strMessageContent, bIsSendEmail);
        }

        //**********************************************************************
        public bool bIsHaveAlarmForHouseID(string strHouseID)
        {
            // Keys can be universal ids, room-derived names or "0", so the caller must pass the
            // same form of key that the Add methods used.
            if (m_Messages.ContainsKey(strHouseID)) return true;

            return false;
        }

        //**********************************************************************
        public string GetStringByControllerID(string strControllerID)
        {
            // Returns an empty string when the key is absent; otherwise the loop finds the
            // matching entry and builds its text.
            string strMessageAfterBuild = string.Empty;

            //Check if the controller has message
            if (!m_Messages.ContainsKey(strControllerID))
                return string.Empty;

            foreach (KeyValuePair<string /*HouseId*/ , GeneralMessage> generalMessage in m_Messages)
            {
                if (generalMessage.Key == strControllerID)
                {
                    strMessageAfterBuild = generalMessage.Value.BuildStringForController(generalMessage.Value);
                    break;
                }
            }
            return strMessageAfterBuild;
        }
        //**********************************************************************
        //----- Key is the universal id of the raw event.
        //**********************************************************************
        public void Add(ProcessedAlarmRecord rawEvent)
        {
            // The first alarm for a key creates the GeneralMessage with that record's time, and
            // later alarms for the same key are appended under that first time.
            string strKey = rawEvent.UniversalId;

            //------ if key not exist allocate new generals  message --
            if (!m_Messages.ContainsKey(strKey))
            {
                m_Messages[strKey] = new GeneralMessage(strKey, rawEvent.Time, Title);
            }

            // This runs for every record before the alarm is attached to its message.
            ObjectFactory.AlarmsNames.PrepareAddMessage(rawEvent);
            //--- add the rawevent to the relevant generalmessages
            RawAlarmRecord alarm = new RawAlarmRecord(rawEvent.Type, rawEvent.Attribute);
            m_Messages[strKey].AddAlarm(alarm);
        }
        //**********************************************************************
        //------- This method was built to handle the specific case of a "Generator Non-operational"
        //------- Alarm which is added to the alarms Html message but with no other alarm parameters
        //------- and not as part of a full 'RawEvent'.  The method adds it as a 'free-text' line,
        //------- using the current time.
        //**********************************************************************
        public void AddGeneratorAlarm(string strAllGeneratorAlarms)
        {
            //------ if key not exist allocate new generals  message --
            if (!m_Messages.ContainsKey("0"))
            {
                // Key "0" is also used by Add(ActiveAlarmsTable) for HouseId 0, so generator text
                // and alarms of house 0 end up in the same message; the time is the local current
                // time as a string.
                m_Messages["0"] = new GeneralMessage("0", System.DateTime.Now.ToString(), Title);
            }
            //--- add the text to the relevant generalmessages
            m_Messages["0"].AddText(strAllGeneratorAlarms);
        }
        //**********************************************************************
        public void Add(ActiveAlarmsTable activeAlarm)
        {
            try
            {
                #region VALIDATE
                DbHouses _dbHouses = ObjectFactory.CreateType<DbHouses>();
                // Without house data no key can be resolved, so the alarm is dropped.
                if (_dbHouses == null)
                {
                    CommunicatorIICommon.ErrorHandler.ErrorMessage("Error Add alarm _dbHouses is null", "Add");
                    return;
                }
                #endregion

                string strKey = DbHouseStaticMethods.GetUniversalId(_dbHouses, activeAlarm.HouseId);

                //If the housId don't exist then crate alert after the Convert will be 0
                if (strKey == null && activeAlarm.HouseId == 0)
                    strKey = "0";

                if (strKey == null)
                {
                    CommunicatorIICommon.ErrorHandler.ErrorMessage("Error could not find the house in house table.", "Add");
                    return;
                }

                //NB SITES HOUSE IS AAA.1.1
                if (strKey.Contains("."))
                {
                    try
                    {
                        strKey = DbHouseStaticMethods.GetRoomName(_dbHouses, activeAlarm.HouseId);
                        strKey = strKey.Replace("House_", "");
                    }
                    catch (Exception ex)
                    {
                        CommunicatorIICommon.ErrorHandler.ProcessException(ex, "Add");
                    }
                }


                // strKey is null here only when the room lookup returned null, and in that case
                // the alarm is skipped.
                if (strKey != null)
                {
                    //------ if key not exist allocate new generals  message --
                    if (!m_Messages.ContainsKey(strKey))
                        m_Messages[strKey] = new GeneralMessage(strKey, activeAlarm.Time, Title);

                    //--- add the activeAlarm to the relevant generalmessages 
                    RawAlarmRecord alarm = new RawAlarmRecord(activeAlarm.TypeId, activeAlarm.Attribute);
                    m_Messages[strKey].AddAlarm(alarm);
                }
            }
            catch (Exception ex)
            {
                // Any other exception is logged and the alarm is not added.
                CommunicatorIICommon.ErrorHandler.ProcessException(ex, "Add");
            }
        }

        public bool bIsEmpty()
        {
            if (m_Messages.Count == 0)
                return true;

            return false;
        }

        /// <summary>
        /// Keys whose built string is empty are left out; the method returns true when at least one
        /// message was added. Keys are unique, so Add cannot hit a duplicate.
        /// </summary>
        public bool BuildMessagesDividedToControllers(out Dictionary<string, string> MessagesDivideByControllers)
        {
            bool bIsMessagesExist = false;
            MessagesDivideByControllers = new Dictionary<string, string>();
            string strMessage = string.Empty;


            foreach (string controllerId in m_Messages.Keys)
            {
                strMessage = GetStringByControllerID(controllerId);
                if (!string.IsNullOrEmpty(strMessage))
                {
                    MessagesDivideByControllers.Add(controllerId, strMessage);
                    bIsMessagesExist = true;
                }
            }
            return bIsMessagesExist;
        }
    }
}
