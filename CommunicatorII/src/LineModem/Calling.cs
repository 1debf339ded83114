/*
 * Polls the power board once per second for the line modem's status while an outgoing call is
 * being placed, and picks the next state from the answer. DoAction stores the context and builds
 * the request once. It then loops on Init, which sends the request and passes the first property
 * named modemstatus to ProcessProperty. ProcessProperty records the status in m_eModemStatus and
 * returns true only on dial-connect. On success the context moves to PlayInitialMessage and that
 * state runs at once; on an error status, or when the polls run out, the context returns to
 * Preliminary and modem initialization restarts.
 */
using System;
using System.Xml;
using CommunicatorIICommon;

namespace CommunicatorII.LineModem
{
    public class Calling : LineModemState
    {
        /// <summary>
        /// Polls left before giving up. It drops by one per failed poll, so with the one-second
        /// sleep 45 polls allow roughly 45 seconds of dialing.
        /// </summary>
        private int m_nCounter = 45;
        private string _request;
        private LineModemContext m_lineModemContext;
        /// <summary>
        /// Last status parsed from the board. It starts as dialing, so only a board answer can set
        /// L_MDM_ERROR and trigger the early exit.
        /// </summary>
        private ModemStatus m_eModemStatus = ModemStatus.L_MDM_DIALING;
        private string Keyword = "LineModemStatus";
        
        public Calling()
        {
            m_nCounter = 45;
            m_lineModemContext = null;
            ErrorHandler.DebugMessage("LineModem Inside constructor of Calling state");
        }
        
        public override bool DoAction(LineModemContext _lineModemContextState)
        {
            m_lineModemContext = _lineModemContextState;
            // The request is built once per call attempt and reused by every poll in the loop
            // below.
            _request = MyResources.PrepareLineModemStatus();
            ErrorHandler.DebugMessage("LineModem In DoAction of calling state");
            bool bRes = false;

            do
            {
                bRes = Init();
                if (!bRes)
                {
                    // An unrecognized status ends the wait at once instead of spending the
                    // remaining polls.
                    if (m_eModemStatus == ModemStatus.L_MDM_ERROR)
                    {
                        ErrorHandler.DebugMessage("LineModem In calling modem status is " + m_eModemStatus.ToString());
                        ErrorHandler.DebugMessage("LineModem In calling wait for status dial connect");
                        break;

                    }
                    System.Threading.Thread.Sleep(1000);
                    m_nCounter--;
                }

            }while ((m_nCounter > 0) && (!bRes));

            // Reached after an error status or once all polls are used. The state is set back to
            // Preliminary before InitializeModem because InitializeModem only queries the modem
            // when the current state is Preliminary.
            if (!bRes)
            {
                ErrorHandler.DebugMessage("LineModem In calling state try to open modem for a call but modem is not ready we are moving back to preliminary state.");
                m_lineModemContext.InsertStringToEventsTable("LineModem In calling state try to open modem for a call but modem is not ready");
                m_lineModemContext.SetNewState(new Preliminary());
                m_lineModemContext.InitializeModem();
                return false;
            }

            ErrorHandler.DebugMessage("LineModem In calling state success open modem for a call move to PlayInitialMessage state.");
            m_lineModemContext.InsertStringToEventsTable("LineModem In calling received answer from  " + m_lineModemContext.GetTelNumber());
            PlayInitialMessage playinitialmessageState = new PlayInitialMessage();
            m_lineModemContext.SetNewState(playinitialmessageState);
            // The next state runs synchronously on this thread, so this DoAction returns only
            // after PlayInitialMessage's DoAction has finished.
            playinitialmessageState.DoAction(m_lineModemContext);

            return true;
        }
    
        private bool Init()
        {
            
            
            ErrorHandler.DebugMessage("LineModem In calling state Sending GetLineModemStatus ");
            
            try
            {
                // Any exception from sending or parsing lands in the outer catch and counts as a
                // failed poll without changing m_eModemStatus.
                XmlDocument resultXmlDocument = PowerSyncConnector.Send(Keyword + "$1", _request);
                ErrorHandler.DebugMessage("LineModem Status response from power board " + resultXmlDocument.InnerXml);

                XmlNodeList properties = resultXmlDocument.GetElementsByTagName("properties");
                if (properties.Count == 0)
                    return false;

                XmlNode properityElement = properties[0];
                if (properityElement.ChildNodes.Count == 0)
                    return false;

                // Only the first child whose name attribute is modemstatus is evaluated and its
                // result returned directly. A list without such a child falls through to false.
                foreach (XmlNode property in properityElement.ChildNodes)
                {
                    if (property.Attributes == null || property.Attributes["name"] == null || property.Attributes["name"].Value != "modemstatus")
                        continue;
                    try
                    {
                        return ProcessProperty(property);
                    }
                    catch (Exception e)
                    {
                        // A non-numeric value makes Convert.ToInt32 throw in ProcessProperty; the
                        // poll fails but the previous status stays, so polling continues.
                        ErrorHandler.ProcessException(e);
                        return false;
                        
                    }
   
                }

            }
            catch (Exception e)
            {
                ErrorHandler.ErrorMessage("LineModem Get exception when Sending Line modem Status request to power board " + e.ToString());
                return false;
                
            }
            
            return false;
        }

     
        private bool ProcessProperty(XmlNode property)
        {
            string propertyname = "name";

            if (property.Attributes == null)
                return false;
            XmlAttribute nameAttribute = property.Attributes[propertyname];
            string name = nameAttribute != null ? nameAttribute.Value : string.Empty;
            XmlAttribute valueAttribute = property.Attributes["value"];
            string value = valueAttribute != null ? valueAttribute.Value : string.Empty;
            // A missing or blank value fails the poll without touching the stored status.
            if (string.IsNullOrWhiteSpace(value))
                return false;
            
            // Only dial-connect returns true; dialing, waiting-for-answer and ready each return
            // false and keep DoAction polling.
            if (name == "modemstatus" && (Convert.ToInt32(value) == Convert.ToInt32(ModemStatus.L_MDM_DIAL_CONNECT)))
            {
                ErrorHandler.DebugMessage("LineModem In Calling state received modem is connected, move to next state which is PlayVoice");
                m_eModemStatus = ModemStatus.L_MDM_DIAL_CONNECT;
                return true;
            }
            else if (name == "modemstatus" && (Convert.ToInt32(value) == Convert.ToInt32(ModemStatus.L_MDM_DIALING)))
            {
                ErrorHandler.DebugMessage("LineModem In Calling state received modem is dialing.");
                m_eModemStatus = ModemStatus.L_MDM_DIALING;
                return false;
                
            }
            else if (name == "modemstatus" && Convert.ToInt32(value) == Convert.ToInt32(ModemStatus.L_MDM_WAITING_ANSWER))
            {
                ErrorHandler.DebugMessage("LineModem In Calling state received modem is waiting answer.");
                m_eModemStatus = ModemStatus.L_MDM_WAITING_ANSWER;
                return false;
            }
            else if (name == "modemstatus" && Convert.ToInt32(value) == Convert.ToInt32(ModemStatus.L_MDM_READY))
            {
                ErrorHandler.DebugMessage("LineModem In Calling state modem is still in ready state.");
                m_eModemStatus = ModemStatus.L_MDM_READY;
                return false;
            }

            // Any other numeric value is treated as an error, which makes DoAction stop polling
            // after this answer.
            m_eModemStatus = ModemStatus.L_MDM_ERROR;
            return false;

        }

    }
}
