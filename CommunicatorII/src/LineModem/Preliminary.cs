/*
 * Polls the power board for the line modem's status until it reports ready, then hands the context
 * to a new Ready state. DoAction stores the context and builds the status request once. It then
 * signals the shared event_syckRamkol event on Ccounter.Instance and calls Init every two seconds
 * until it succeeds. Init sends the request through PowerSyncConnector and passes the first child
 * of the first "properties" element to ProcessProperty. ProcessProperty switches the context to
 * Ready when the property is "modemstatus" with the ready value. DoAction blocks its caller until
 * that happens.
 */
using System;
using CommunicatorIICommon;

namespace CommunicatorII.LineModem
{
    public class Preliminary : LineModemState
    {
        /// <summary>
        /// Sent with "$1" appended as the first argument of PowerSyncConnector.Send.
        /// </summary>
        private readonly string Keyword = "LineModemStatus";
        private string _request;
        /// <summary>
        /// Set by DoAction. ProcessProperty uses it to switch states, so DoAction must run before
        /// Init.
        /// </summary>
        private LineModemContext m_lineModemContext;

        public Preliminary()
        {
            ErrorHandler.DebugMessage(
                "LineModem Inside constructor of preliminary state");
        }

        private void ReleaseTheEventThatSyncWithRamkol()
        {
            try
            {
                // Ready waits up to 100 seconds on this event before dialing or handling an
                // incoming call, so setting it here lets a waiting Ready continue.
                Ccounter.Instance.event_syckRamkol.Set();
                ErrorHandler.DebugMessage("LineModem Ramkol successfully released the event_syckRamkol Event");
            }
            catch (Exception ex)
            {
                // A failure is only logged; DoAction still goes on polling.
                ErrorHandler.ErrorMessage("LineModem Ramkol got exception when trying to release the Event " +
                                          ex.ToString());
            }
        }

        public override bool DoAction(LineModemContext _lineModemContextState)
        {
            ErrorHandler.DebugMessage("LineModem Inside DoAction of preliminary state");
            m_lineModemContext = _lineModemContextState;
            // Built once per DoAction and reused by every retry.
            _request = MyResources.PrepareLineModemStatus();

            // Release the Ramkol state thread because somebody wait for it on list
            ErrorHandler.DebugMessage("Ramkol release the event event_syckRamkol ");
            ReleaseTheEventThatSyncWithRamkol();

            bool retVal = false;
            // Keeps retry until we return with status other than not ready 
            do
            {
                // Init catches its own exceptions and returns false, so the only way out of this
                // loop is a ready status.
                retVal = Init();
                if (!retVal)
                {
                    ErrorHandler.DebugMessage(
                        "LineModem Inside DoAction of preliminary state - received status from modem not ready, try again in 2 seconds");
                    // Each failed attempt waits two seconds before the next request.
                    System.Threading.Thread.Sleep(2000);
                }
            } while (!retVal);

            // Always true, because the loop above exits only after a successful Init.
            return true;
        }

        private bool Init()
        {
            ErrorHandler.DebugMessage("LineModem in Preliminary state Sending GetLineModemStatus ");
            var retVal = false;
            try
            {
                // A null response throws when InnerXml is read; the outer catch turns that into
                // false and the caller retries.
                var xmlDoc = PowerSyncConnector.Send(Keyword + "$1", _request);
                ErrorHandler.DebugMessage("LineModem  Status response from power board " + xmlDoc.InnerXml);

                // Validate first by properties
                var properties = xmlDoc.GetElementsByTagName("properties");
                // A response without a "properties" element counts as not ready and is retried.
                if (properties.Count == 0)
                {
                    return false;
                }

                var node = properties[0];
                if (node.ChildNodes.Count == 0)
                {
                    return false;
                }
                try
                {
                    // Only the first property is inspected; any later ones are ignored.
                    var child1 = node.ChildNodes[0];
                    retVal = ProcessProperty(child1);
                    if (retVal)
                    {
                        ErrorHandler.DebugMessage(
                            "LineModem  In preliminary modem is connected exit the preliminary state");
                    }
                    else
                    {
                        ErrorHandler.DebugMessage(
                            "LineModem  In preliminary state Process property return false");
                    }
                }
                catch (Exception ex2)
                {
                    // Exceptions from ProcessProperty land here, for example a non-numeric value
                    // rejected by Convert.ToInt32. They leave retVal false, so the attempt is
                    // retried.
                    ErrorHandler.ProcessException(ex2);
                }
                return retVal;
            }
            catch (Exception ex)
            {
                ErrorHandler.ErrorMessage("LineModem Get exception when Sending Line modem Status request to power board " +
                                   ex.ToString());
                return false;
            }
        }

        private bool ProcessProperty(System.Xml.XmlNode property)
        {
            string attribteName = "name";
            // Nodes such as text nodes have no attribute collection and are treated as not ready.
            if (property.Attributes == null)
            {
                return false;
            }
            var node1 = property.Attributes[attribteName];
            // A missing name becomes empty and can never match "modemstatus".
            var name = node1 != null ? node1.Value : string.Empty;

            var node11 = property.Attributes["value"];
            var value = node11 != null ? node11.Value : string.Empty;
            if (string.IsNullOrWhiteSpace(value))
            {
                return false;
            }
            // The value string is parsed and compared with the integer of L_MDM_READY. Any other
            // number, or any other name, falls through to false.
            if (name == "modemstatus" &&
                 Convert.ToInt32(value) == Convert.ToInt32(ModemStatus.L_MDM_READY))
            {
                ErrorHandler.DebugMessage(
                     "LineModem In Preliminary state received modem is ready, move to next state which is ready");

                // The Ready constructor starts its background polling task before SetNewState
                // runs, so polling is already under way when the state switches.
                m_lineModemContext.SetNewState(new Ready(m_lineModemContext));
                ErrorHandler.DebugMessage(
                    "LineModem In Preliminary state received modem is ready return true");
                return true;
            }

            ErrorHandler.DebugMessage(
                "LineModem  In Preliminary state received status " + value + "from modem Try again");
            return false;
        }
    }
}
