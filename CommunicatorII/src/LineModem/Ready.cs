/*
 * Runs the line modem's ready state, in which a background task polling for incoming calls and
 * DoAction's outgoing dial requests share one AutoResetEvent. The constructor starts the polling
 * task, which runs about every two seconds. Each round it takes the event, queries the incoming
 * call status and then releases the event. On an incoming call it waits for event_syckRamkol,
 * clears messages and moves to PasswordConfirm; on an error status it goes back to Preliminary.
 * DoAction takes the same event for up to 60 seconds. If there is a number plus a test call or
 * queued messages, it waits for event_syckRamkol and dials through Init, which moves to Calling or
 * back to Preliminary. The polling task stops once it cannot take the event within 500 ms, meaning
 * DoAction is holding it.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Xml;
using CommunicatorIICommon;

namespace CommunicatorII.LineModem
{
    public class Ready : LineModemState
    {
        /// <summary>
        /// Used with "$1" appended for both the dial request and the incoming call status request.
        /// </summary>
        private readonly string Keyword = "LineModemGetIncomingCallStatus";

        /// <summary>
        /// Starts signaled, so the first waiter passes at once. Each successful WaitOne resets it,
        /// so only one of the polling task or DoAction proceeds until Set is called again.
        /// </summary>
        private readonly AutoResetEvent
            m_EventSyncBetweenIncomingAndOutGoingCalls = new AutoResetEvent(true);

        /// <summary>
        /// Dial request, built by DoAction from the context's phone number.
        /// </summary>
        private string _request;
        /// <summary>
        /// Status request, built once when polling starts and reused on every poll.
        /// </summary>
        private string _requestIncomingCall;
        /// <summary>
        /// Set by the constructor; DoAction later replaces it with its argument. The polling task
        /// reads whichever value is current.
        /// </summary>
        private LineModemContext m_lineModemContext;

        public Ready(LineModemContext LineModemContext)
        {
            m_lineModemContext = LineModemContext;
            ErrorHandler.DebugMessage(
                "LineModem Inside constructor of Ready state");
            // Only the events-table insert depends on this check; polling starts either way.
            if (m_lineModemContext != null)
            {
                try
                {
                    m_lineModemContext.InsertStringToEventsTable("Line Modem in ready state Start getting modem status");
                }
                catch (Exception ex)
                {
                    // A failed insert is logged and construction continues.
                    ErrorHandler.ErrorMessage("LineModem Error insert to Events db the string Line Modem in ready state Start getting modem status" + ex.ToString());
                }
            }
            ErrorHandler.DebugMessage(
                "LineModem Inside ready state Start the process of CheckStatus of incoming call");
            // Returns as soon as the task is launched, so polling is still running when the next
            // log line is written.
            CheckModemStatusAndIncomingCalls();
            ErrorHandler.DebugMessage(
                "LineModem Inside ready state STOP the process of CheckStatus of incoming call");
        }
        
        public override bool DoAction(LineModemContext _lineModemContextState)
        {
            ErrorHandler.DebugMessage(
                "LineModem Inside DoAction of Ready state wait for the event EventSyncBetweenIncomingAndOutGoingCalls");
            // The polling task releases the event after each poll and then sleeps two seconds, so
            // DoAction can normally take it within that gap. If it cannot within 60 seconds, the
            // modem is reinitialized from Preliminary and DoAction returns false.
            if (!m_EventSyncBetweenIncomingAndOutGoingCalls.WaitOne(TimeSpan.FromSeconds(60)))
            {
                ErrorHandler.DebugMessage(
                    "LineModem Inside DoAction of Ready state failed to catch the event m_EventSyncBetweenIncomingAndOutGoingCalls go back to preliminary");
                m_lineModemContext.SetNewState(new Preliminary());
                m_lineModemContext.InitializeModem();
                return false;
            }

            ErrorHandler.DebugMessage(
                "LineModem Inside DoAction of Ready state catch the event EventSyncBetweenIncomingAndOutGoingCalls");
            var retVal = false;
            // The context is replaced only after the wait succeeds.
            m_lineModemContext = _lineModemContextState;
            var telNumber = m_lineModemContext.GetTelNumber();
            ErrorHandler.DebugMessage("LineModem Tel number is " + telNumber);
         
            bool IsSendMessage = false;
            var MessageDictionary = m_lineModemContext.GetMessagesDictionary();
            // A non-null, non-empty dictionary counts as queued messages to deliver.
            if ((MessageDictionary != null) && (MessageDictionary.Count > 0))
            {
                IsSendMessage = true;
            }
            // A call is placed only with a non-empty number and either a test call or queued
            // messages. For example, an empty number with queued messages goes to the else branch.
            if (telNumber != string.Empty && (m_lineModemContext.GetIsTestCall() || IsSendMessage))
            {
                ErrorHandler.DebugMessage(
                    "Ramkol In DoAction of Ready wait for event_syckRamkol  in order to play the message");
                // This event is set by Preliminary.DoAction. While waiting here DoAction still
                // holds the sync event, so the polling task's next 500 ms wait can fail and end
                // polling.
                if (!Ccounter.Instance.event_syckRamkol.WaitOne(TimeSpan.FromSeconds(100)))
                    //Wait Until the Ramkol play the messages or Test messages
                {
                    ErrorHandler.DebugMessage(
                        "LineModem Failed to catch the event event_syckRamkol back to preliminary");
                    m_lineModemContext.SetNewState(new Preliminary());
                    m_lineModemContext.InitializeModem();
                    return false;
                }

                ErrorHandler.DebugMessage(
                    "LineModem Ramkol In Ready  After the wait for the Mutex in order to play the message");

                m_lineModemContext.InsertStringToEventsTable("LineModem Received request to create phone call to " +
                                                             telNumber);
                ErrorHandler.DebugMessage("LineModem Received request to create phone call to " + telNumber);

                _request = MyResources.PrepareLineModemCalling(telNumber);
                // Init runs the Calling state on this thread and handles its own failures. retVal
                // is true whether or not the dial succeeded.
                Init();
                retVal = true;
            }
            else
            {
                ErrorHandler.DebugMessage(
                    "LineModem we are in ready state but no Test call or Phone call is required ");
                retVal = false;
                // No call is needed, so the state returns to Preliminary and the modem is
                // reinitialized.
                m_lineModemContext.SetNewState(new Preliminary());
                m_lineModemContext.InitializeModem();
            }
            ErrorHandler.DebugMessage(
               "LineModem we are in ready state Finished All and release the event m_EventSyncBetweenIncomingAndOutGoingCalls ");
            // Reached by both paths that passed the 60-second wait. It releases the event so a
            // still-running polling task can resume.
            m_EventSyncBetweenIncomingAndOutGoingCalls.Set();
            return retVal;
        }

        private void Init()
        {
            ErrorHandler.DebugMessage("LineModem Sending Dial command to the modem");
            try
            {
                var xmlDoc = PowerSyncConnector.Send(Keyword + "$1", _request);
                ErrorHandler.DebugMessage("LineModem response to dial request from power board " + xmlDoc.InnerXml);
                // An empty response is treated as a failed dial.
                if (string.IsNullOrEmpty(xmlDoc.InnerXml))
                {
                    // We have some error when trying to call go back To pre 
                    ErrorHandler.DebugMessage(
                        "LineModem response to dial request we have error go back to preliminary state but release current thread");
                    m_lineModemContext.SetNewState(new Preliminary());
                    m_lineModemContext.InitializeModem();
                }
                else
                {
                    ErrorHandler.DebugMessage("LineModem response to dial request GOOD move to Calling state");
                    var calllineState = new Calling();
                    m_lineModemContext.SetNewState(calllineState);
                    // Calling.DoAction runs synchronously, so DoAction does not return or release
                    // the sync event until that call finishes.
                    calllineState.DoAction(m_lineModemContext);
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one from a null response, sends the state back to
                // Preliminary.
                ErrorHandler.DebugMessage("LineModem Got exception when Sending Line modem Status request to power board " + ex.ToString());
                ErrorHandler.ProcessException(ex);
                m_lineModemContext.SetNewState(new Preliminary());
                m_lineModemContext.InitializeModem();
            }
        }

        private void CheckModemStatusAndIncomingCalls()
        {
            ErrorHandler.DebugMessage("LineModem Inside CheckModemStatusAndIncomingCalls of ready state");
            _requestIncomingCall = MyResources.PrepareLineModemIncomingCallStatus();
            // Captured by the task's lambda and overwritten on each poll.
            var eResult = ModemStatus.L_MDM_READY;

            // The task is neither awaited nor stored; it handles its own exceptions in the catch
            // below.
            var CheckIncomingCallStatus = Task.Factory.StartNew(() =>
            {

                bool ContinueToCheckStatus = true;
                try
                {
                do
                {
                    ErrorHandler.DebugMessage("LineModem Inside CheckModemStatusAndIncomingCalls wait for the event m_EventSyncBetweenIncomingAndOutGoingCalls");

                    // A failed 500 ms wait means DoAction holds the event. The loop ends without
                    // calling Set, leaving DoAction to release it.
                    if (!m_EventSyncBetweenIncomingAndOutGoingCalls.WaitOne(TimeSpan.FromMilliseconds(500)))
                    {
                        ErrorHandler.DebugMessage("LineModem Inside CheckModemStatusAndIncomingCalls FAILED to catch the event m_EventSyncBetweenIncomingAndOutGoingCalls ");
                        ErrorHandler.DebugMessage("LineModem Inside CheckModemStatusAndIncomingCalls Stop getting status for incoming call there is out call.");
                        ContinueToCheckStatus = false;
                        break;
                    }
                    ErrorHandler.DebugMessage("LineModem Inside CheckModemStatusAndIncomingCalls catch the event m_EventSyncBetweenIncomingAndOutGoingCalls");
                    ErrorHandler.DebugMessage("LineModem Inside CheckModemStatusAndIncomingCalls before sending GetStatus");
                    eResult = InitCheckIncomingCall();
                    ErrorHandler.DebugMessage("LineModem Inside CheckModemStatusAndIncomingCalls After sending GetStatus");

                    switch (eResult)
                    {
                        case ModemStatus.L_MDM_INCOMMING_CALL:
                            ErrorHandler.DebugMessage("LineModem Ramkol In Ready Received incoming call wait for the Event event_syckRamkol. in order to play the message");
                            ErrorHandler.DebugMessage("LineModem In ready set incoming call exist");
                            // Marks an incoming call on Ccounter while this task waits for
                            // event_syckRamkol.
                            Ccounter.Instance.SetIncomingCallExist(true);
                            // On timeout the state returns to Preliminary. The return ends the
                            // task before the Set below, so the sync event stays taken.
                            if (!Ccounter.Instance.event_syckRamkol.WaitOne(TimeSpan.FromSeconds(100)))
                            {
                                ErrorHandler.ErrorMessage("LineModem Failed to catch the event event_syckRamkol back to preliminary");
                                m_lineModemContext.SetNewState(new Preliminary());
                                m_lineModemContext.InitializeModem();
                                return;
                            }
                            Ccounter.Instance.SetIncomingCallExist(false);
                            ErrorHandler.DebugMessage("LineModem In ready set incoming call exist is false , no current incoming call.");
                            ErrorHandler.DebugMessage("LineModem Ramkol In Ready Received incoming call  After the wait for the Event in order to play the message");

                            m_lineModemContext.InsertStringToEventsTable("LineModem In ready state received incoming call");
                            ErrorHandler.DebugMessage(
                                "LineModem %%%%%%%%%%%% in ready state Received modem has incoming call");
                            // The context's messages are cleared before PasswordConfirm takes
                            // over.
                            m_lineModemContext.ClearMessages();
                            ContinueToCheckStatus = false;
                            var passwordConfirm = new PasswordConfirm();
                            m_lineModemContext.SetNewState(passwordConfirm);
                            // PasswordConfirm.DoAction runs on this task's thread. The sync event
                            // is released only after it returns, and the loop then ends because
                            // ContinueToCheckStatus is false.
                            passwordConfirm.DoAction(m_lineModemContext);
                            break;
                        case ModemStatus.L_MDM_ERROR:
                            ErrorHandler.DebugMessage(
                                "LineModem %%%%%%%%%%%% in ready state received modem is not connected back to preliminary state.");
                            // Polling stops and the modem is reinitialized. The event is still
                            // released after the switch.
                            ContinueToCheckStatus = false;
                            m_lineModemContext.SetNewState(new Preliminary());
                            m_lineModemContext.InitializeModem();
                            break;
                        // Ready and no reply both keep polling. L_MDM_DIALING has no case of its
                        // own, so it reaches the default branch and polling continues.
                        case ModemStatus.L_MDM_READY:
                            ErrorHandler.DebugMessage(
                                "LineModem %%%%%%%%%%%% in ready Do noting, no income call and no error");
                            break;
                        case ModemStatus.L_MDM_NONE:
                            ErrorHandler.DebugMessage(
                                "LineModem %%%%%%%%%%%% in ready Received no reply from moden");
                            break;
                        default:
                            ErrorHandler.DebugMessage(
                                "LineModem %%%%%%%%%%%% in ready state Received default state not supose to happen retry asking the modem");
                            break;
                    }
                    ErrorHandler.DebugMessage("LineModem Inside CheckModemStatusAndIncomingCalls release the event m_EventSyncBetweenIncomingAndOutGoingCalls");
                    // Releasing before the two-second sleep gives DoAction a window to take the
                    // event between polls.
                    m_EventSyncBetweenIncomingAndOutGoingCalls.Set();
                    Thread.Sleep(2000);
                } while (ContinueToCheckStatus);
                }
                catch (Exception ex)
                {
                    ErrorHandler.ErrorMessage("LineModem In ready state exception in the task of GetIncomingCallModemStatus " + ex.ToString());
                    // On an exception the event is released, so DoAction is not left blocked, and
                    // polling ends.
                    m_EventSyncBetweenIncomingAndOutGoingCalls.Set();
                }
                ErrorHandler.DebugMessage("LineModem In ready state Exit the task of GetIncomingCallModemStatus.");
            });
        }

        private ModemStatus InitCheckIncomingCall()
        {
            ErrorHandler.DebugMessage("LineModem in ready state Sending GetLineModemIncomingCallStatus ");
            try
            {
                var xmlDoc = PowerSyncConnector.Send(Keyword + "$1", _requestIncomingCall);
                ErrorHandler.DebugMessage("LineModem in ready state Status response from power board " + xmlDoc.InnerXml);

                // Validate first by properties
                var properties = xmlDoc.GetElementsByTagName("properties");
                // A missing "properties" element maps to L_MDM_NONE, which keeps the poll loop
                // running.
                if (properties.Count == 0)
                {
                    return ModemStatus.L_MDM_NONE; // no proper responsed received business as usual
                }

                var node = properties[0];
                if (node.ChildNodes.Count == 0)
                {
                    // An empty properties element also maps to L_MDM_NONE.
                    return ModemStatus.L_MDM_NONE; // no proper reply received business as usual
                }
                var eRetValLocal = ModemStatus.L_MDM_ERROR;
                // The break after the first iteration means only the first child property is
                // examined.
                foreach (XmlNode child in node.ChildNodes)
                {
                    try
                    {
                        var child1 = child;
                        ErrorHandler.DebugMessage(
                            "LineModem in ready state Status process the first property");
                        eRetValLocal = ProcessIncomingCallStatusProperty(child1);
                        break;
                    }
                    catch (Exception ex)
                    {
                        // Parsing failures, such as a non-numeric value, map to L_MDM_ERROR, which
                        // sends the poll loop back to Preliminary.
                        ErrorHandler.ErrorMessage("LineModem Get exception when Sending Line modem Status request to power board " +
                                                  ex.ToString());
                        return ModemStatus.L_MDM_ERROR;
                    }
                }
                return eRetValLocal;
            }
            catch (Exception ex)
            {
                // Send failures, or a null response, map to L_MDM_ERROR and therefore also end
                // polling.
                ErrorHandler.ErrorMessage("LineModem Get exception when Sending Line modem Status request to power board " +
                                          ex.ToString());
                return ModemStatus.L_MDM_ERROR;
            }
        }

        private ModemStatus ProcessIncomingCallStatusProperty(XmlNode property)
        {
            string attribteName = "name";
            if (property.Attributes == null)
            {
                // Nodes without attributes are reported as an error status.
                return ModemStatus.L_MDM_ERROR;
            }
            var node1 = property.Attributes[attribteName];
            var name = node1 != null ? node1.Value : string.Empty;

            var node11 = property.Attributes["value"];
            var value = node11 != null ? node11.Value : string.Empty;
            if (string.IsNullOrWhiteSpace(value))
            {
                // An empty or whitespace value is reported as an error, which ends polling and
                // reinitializes the modem.
                return ModemStatus.L_MDM_ERROR;
            }
            // Only the name "modemstatus" is accepted. The incoming call value maps to itself,
            // ready or in-test maps to L_MDM_READY, and dialing maps to L_MDM_DIALING. Any other
            // value or name becomes L_MDM_ERROR.
            if (name == "modemstatus" &&
                Convert.ToInt32(value) == Convert.ToInt32(ModemStatus.L_MDM_INCOMMING_CALL))
            {
                ErrorHandler.DebugMessage("LineModem In Ready state received modem status Incoming Call");
                return ModemStatus.L_MDM_INCOMMING_CALL;
            }
            // For example, a value equal to L_MDM_IN_TEST is reported as L_MDM_READY, so polling
            // carries on during a test call.
            if (name == "modemstatus" && (Convert.ToInt32(value) == Convert.ToInt32(ModemStatus.L_MDM_READY)
                || Convert.ToInt32(value) == Convert.ToInt32(ModemStatus.L_MDM_IN_TEST)))
            {
                ErrorHandler.DebugMessage("LineModem  In ready state value 2 or during test");
                return ModemStatus.L_MDM_READY;
            }
            if (name == "modemstatus" && Convert.ToInt32(value) == Convert.ToInt32(ModemStatus.L_MDM_DIALING))
            {
                ErrorHandler.DebugMessage("LineModem  In ready state Modem is dialing now because of incoming call");
                return ModemStatus.L_MDM_DIALING;
            }
            return ModemStatus.L_MDM_ERROR;
        }
    }
}
