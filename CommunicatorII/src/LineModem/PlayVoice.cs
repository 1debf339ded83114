/*
 * Runs a connected phone call that reads queued alarm messages aloud with text-to-speech and
 * reacts to the keys the caller presses. DoAction starts a background task that keeps polling the
 * power board for modem status and pressed keys. On the calling thread it then walks the context's
 * message dictionary, speaking each message and then a menu prompt, and acts on the key: * resets
 * the alarm for an authorized operator, 1 replays, 9 moves on and 0 ends the call. The two threads
 * share the pressed-key field and two AutoResetEvents. One event is a single token that lets only
 * one utterance play at a time and is handed back by the SpeakCompleted handlers; the other holds
 * the poller back until the player has taken a fresh key. When the messages run out, the caller
 * hangs up, the modem drops or prompts go unanswered, Init sends an end-call request and returns
 * the context to Preliminary.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using System.Speech.Synthesis;
using System.Timers;
using System.Threading;
using System.Xml;
using CommunicatorIICommon;

namespace CommunicatorII.LineModem
{
    /// <summary>
    /// Line-modem state for a connected call. The constructor loads the voice settings, and
    /// DoAction runs the whole call and blocks until it ends.
    /// </summary>
    public class PlayVoice : LineModemState
    {
        #region variables

        /// <summary>
        /// End-call request built in Init.
        /// </summary>
        private string _request;
        /// <summary>
        /// Prefix of the PowerSyncConnector target; "$1" is appended for both the status poll and
        /// the end-call request.
        /// </summary>
        private string Keyword = "LineModemStatus";
        /// <summary>
        /// Modem-status request, rebuilt before every poll.
        /// </summary>
        private string _requestGetLineModemStatus;
        /// <summary>
        /// Shared key slot. The polling task writes it and PlayTheVoice reads it. Empty means no
        /// key; it can also hold the m_strModemIsNotConnected sentinel.
        /// </summary>
        string m_strKeyPressedReturnValueFromModem = string.Empty;
        /// <summary>
        /// Prompt offering *, used only when the current house is not "0" and the operator's
        /// ResetMaster is true.
        /// </summary>
        string m_strAckAndResetMsg = "For acknolage, please press *. To replay house message, please press 1. To play next house messages, please press 9. To end the call, please press 0";
        string m_strJustAckMsgNoReset = "To replay house message, please press 1. To play next house messages, please press 9. To end the call, please press 0";
        string m_strUserNotAuthorized = "User is not authorized to reset alarms.";
        string m_strSendingMessageToResetAlarm = "Sending message to reset alarm for ";

        /// <summary>
        /// True while a menu prompt is speaking. reader_SpeakAckResetMessageCompleted clears it,
        /// and PlayMsgToAckReplyEtc spins until it is false.
        /// </summary>
        bool m_bMsgToAckReplyEtcCurrentllyPlaying;
        /// <summary>
        /// Speaking token, created signaled so the first utterance can start. Every play method
        /// takes it before creating a synthesizer, and the SpeakCompleted handlers set it again.
        /// </summary>
        private AutoResetEvent m_EventSyncPlayMsg = new AutoResetEvent(true);
        /// <summary>
        /// Created unsignaled. The polling task waits on it for up to 5 s after storing a key, and
        /// PlayTheVoice sets it when it handles *, 1 or 9.
        /// </summary>
        private AutoResetEvent m_EventIsThereIsDataToHandle = new AutoResetEvent(false);
        /// <summary>
        /// Counts idle passes of the default case for the whole call, across messages; only its
        /// value modulo 10 is used.
        /// </summary>
        int m_nWaitBeforeRePlayMsgToAckReplyEtc;
        /// <summary>
        /// Prompt replays since the last *, 1 or 9. More than 3 ends the call.
        /// </summary>
        int m_nNumberOfTimesWesoundAckMsg;

        int m_nRate;
        int m_nVolume;
        /// <summary>
        /// Synthesizer of the current utterance. It is null between utterances because the
        /// completion handlers dispose it and clear it.
        /// </summary>
        SpeechSynthesizer m_reader;

        /// <summary>
        /// Stays null until DoAction supplies the context.
        /// </summary>
        LineModemContext m_lineModemContext;

        #endregion // variables

        #region constructor d'tor
        /// <summary>
        /// Defaults of volume 100 and rate -2 stay in place when the settings table is empty or
        /// reading it fails. Only the first row is read.
        /// </summary>
        public PlayVoice()
        {
            m_lineModemContext = null;
            m_nWaitBeforeRePlayMsgToAckReplyEtc = 0;
            m_nNumberOfTimesWesoundAckMsg = 0;
            ErrorHandler.DebugMessage("LineModem Inside constructor of PlayVoice state");
            m_nVolume = 100;
            m_nRate = -2;

            try
            {
                DbAlarmSettings oAlarmSettings = ObjectFactory.CreateType<DbAlarmSettings>();

                if (oAlarmSettings.Count() > 0)
                {
                    try
                    {
                        m_nRate = Convert.ToInt32(oAlarmSettings.GetDataTable().Rows[0]["VoiceSpeachSpeed"]).GetRealSpeechSpeed();
                        // LineOutVolume is scaled by 10, so a setting of 7 gives a Volume of 70.
                        // SpeechSynthesizer.Volume accepts 0 to 100.
                        m_nVolume = Convert.ToInt32(oAlarmSettings.GetDataTable().Rows[0]["LineOutVolume"])*10;
                    }
                    catch (Exception Ex)
                    {
                        ErrorHandler.ProcessException(Ex);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);   
            }
        }

        #endregion // constructor d'tor

        #region public functions
        /// <summary>
        /// Polling starts first so that keys pressed during the first message are caught. The
        /// method returns true only after PlayTheVoice has finished, Init included.
        /// </summary>
        public override bool DoAction(LineModemContext _lineModemContextState)
        {
            ErrorHandler.DebugMessage("LineModem Inside DoAction of PlayVoice");
            m_lineModemContext = _lineModemContextState;
            GetUserInput();
            PlayTheVoice();
            return true;
        }

        #endregion // public functions

        #region private functions
        /// <summary>
        /// Called back-to-back by the polling task with no delay. Its pace comes from the send
        /// round trip and the 5-second key waits in ProcessProperty.
        /// </summary>
        private void GetLineModemStatusMsg()
        {
            ErrorHandler.DebugMessage("LineModem In PlayVoice, send modem status to get user request.");
            _requestGetLineModemStatus = MyResources.PrepareLineModemStatus();

            InitGetLineModemStatus();
        }

        private void InitGetLineModemStatus()
        {
            try
            {
                // Synchronous call. The response is expected to contain a properties element whose
                // children carry name and value attributes.
                XmlDocument responseGetLineModemStatus = PowerSyncConnector.Send(Keyword + "$1", _requestGetLineModemStatus);

                XmlNodeList responseProperties =
                   responseGetLineModemStatus.GetElementsByTagName("properties");

                // With no properties element the key slot is left unchanged and the next poll
                // follows immediately.
                if (responseProperties.Count == 0)
                {
                    return;
                }

                XmlNode responseProperty = responseProperties[0];

                if (responseProperty.ChildNodes.Count == 0)
                {
                    ErrorHandler.DebugMessage("LineModem Inside PlayVoice Error Getting modem status and key pressed by the user" );
                    return;
                }

                foreach (XmlNode childProperty in responseProperty.ChildNodes)
                {
                    try
                    {
                        ProcessProperty(childProperty);
                        
                        // Stops at the sentinel so that a later keypressed property in the same
                        // response cannot overwrite it.
                        if (m_strKeyPressedReturnValueFromModem == m_strModemIsNotConnected)
                        {
                            break;
                        }
                    }
                    catch (Exception ex)
                    {
                        // A bad property, such as a non-numeric modemstatus that makes
                        // Convert.ToInt32 throw, is logged, and the next property is still
                        // processed.
                        ErrorHandler.ProcessException(ex);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure of the send is logged only, and the polling loop simply tries again.
                ErrorHandler.ErrorMessage("LineModem Get exception when Sending LineModem Status request to power board " + ex.ToString());
            }
        }

        string m_strModemIsNotConnected = "ModemIsNotConnected";

        /// <summary>
        /// Maps one name/value property onto the key slot. A connected status changes nothing, so
        /// the slot keeps its previous value.
        /// </summary>
        private void ProcessProperty(XmlNode property)
        {
            const string attrNam = "name";
            if (property.Attributes == null)
            {
                return;
            }
            XmlAttribute nameAttr = property.Attributes[attrNam];
            string name = nameAttr != null ? nameAttr.Value : string.Empty;

            XmlAttribute valueAttr = property.Attributes["value"];
            string value = valueAttr != null ? valueAttr.Value : string.Empty;

            // A missing or blank value attribute is ignored for both property names.
            if (string.IsNullOrWhiteSpace(value))
            {
                return;
            }
            
            if (name == "modemstatus")
            {
               // Any status other than dial-connect or incoming-call counts as a dropped line.
               if (Convert.ToInt32(value) != Convert.ToInt32(ModemStatus.L_MDM_DIAL_CONNECT) &&
                   Convert.ToInt32(value) != Convert.ToInt32(ModemStatus.L_MDM_INCOMMING_CALL))
                {
                    ErrorHandler.DebugMessage("LineModem In PlayVoice state, we received modem status not connected.");
                    m_strKeyPressedReturnValueFromModem = m_strModemIsNotConnected;
                    ErrorHandler.DebugMessage("LineModem In PlayVoice state, we received modem status not connected and value of m_strKeyPressedReturnValueFromModem is ." + m_strKeyPressedReturnValueFromModem);
                    return;
                }
            }
            // Codes 10, 11 and 12 become "0", "*" and "#", and 1 and 9 pass through unchanged; for
            // example "11" stores "*". Any other code, such as "2", clears the slot.
            if (name == "keypressed")
            {
                if (value == "10")
                {
                    m_strKeyPressedReturnValueFromModem = "0";
                    // Holds this polling task for up to 5 s so the player can read the key before
                    // the next poll overwrites it. PlayTheVoice never sets the event for "0" or
                    // "#", so for those keys the wait ends on its timeout unless an earlier Set
                    // left the event signaled.
                    m_EventIsThereIsDataToHandle.WaitOne(5000);
                    m_lineModemContext.InsertStringToEventsTable("LineModem received DTMF 0 ");
                }
                else if (value == "11")
                {
                    m_strKeyPressedReturnValueFromModem = "*";
                    m_EventIsThereIsDataToHandle.WaitOne(5000);
                    m_lineModemContext.InsertStringToEventsTable("LineModem received DTMF * ");
                }
                else if (value == "12")
                {
                    m_strKeyPressedReturnValueFromModem = "#";
                    m_EventIsThereIsDataToHandle.WaitOne(5000);
                    m_lineModemContext.InsertStringToEventsTable("LineModem received DTMF #");
                }
                else if (value == "1")
                {
                    m_strKeyPressedReturnValueFromModem = value;
                    ErrorHandler.DebugMessage("LineModem @@@@@@@@@@@@@@@@@@   User pressed the 1 on the phone block getting data until handle this request");
                    m_EventIsThereIsDataToHandle.WaitOne(5000);
                    m_lineModemContext.InsertStringToEventsTable("LineModem received DTMF 1");
                }
                else if (value == "9")
                {
                   m_strKeyPressedReturnValueFromModem = value;
                   m_EventIsThereIsDataToHandle.WaitOne(5000);
                    m_lineModemContext.InsertStringToEventsTable("LineModem received DTMF 9");
                }
                else
                {
                    m_strKeyPressedReturnValueFromModem = string.Empty;
                    m_lineModemContext.InsertStringToEventsTable("LineModem received NO DTMF ");
                }
                ErrorHandler.DebugMessage("LineModem @@@@@@@@@@@@@@@@@@   Message Pressed by user is " + m_strKeyPressedReturnValueFromModem);
            }
        }

        /// <summary>
        /// "0" gives "Power board" and any other id gives, for example, "house 3".
        /// </summary>
        string GetHouseName(string strHouseNumber)
        {
            string strRetVal = string.Empty;

            if (strHouseNumber == "0")
            {
                strRetVal = "Power board";
            }
            else
            {
                strRetVal = "house " + strHouseNumber;
            }

            return strRetVal;
        }

        /// <summary>
        /// Speaks the menu prompt and blocks the caller until the prompt finishes or a key cancels
        /// it.
        /// </summary>
        private void PlayMsgToAckReplyEtc(string HouseID)
        {
            try
            {
                ErrorHandler.DebugMessage("LineModem In function PlayMsgToAckReplyEtc befor waitOne");
                // If the token is not free within 60 s, the modem is reset to Preliminary and
                // nothing is played.
                if (m_EventSyncPlayMsg.WaitOne(60000) == false)
                {
                    ErrorHandler.DebugMessage("LineModem In function PlayMsgToAckReplyEtc Failed to catch the event m_EventSyncPlayMsg back to preliminary");
                    m_lineModemContext.SetNewState(new Preliminary());
                    m_lineModemContext.InitializeModem();
                    return;
                }

                ErrorHandler.DebugMessage("LineModem In function PlayMsgToAckReplyEtc AFTER waitOne");
                    m_reader = new SpeechSynthesizer();
                    m_reader.Rate = m_nRate;
                    m_reader.Volume = m_nVolume;
                    ErrorHandler.DebugMessage("LineModem Start of play msg to ack reply etc");
                    m_reader.SpeakCompleted += new EventHandler<SpeakCompletedEventArgs>(reader_SpeakAckResetMessageCompleted);
                    // Raised before SpeakAsync, so the spin loop below cannot exit before the
                    // prompt starts.
                    m_bMsgToAckReplyEtcCurrentllyPlaying = true;
                    m_reader.SelectVoiceByHints(VoiceGender.Female);

                try
                {
                    // Same test as the * handling in PlayTheVoice, but without a null check on the
                    // operator.
                    if (!HouseID.Equals("0") && Convert.ToBoolean(m_lineModemContext.GetOperator().ResetMaster))
                    {
                        m_lineModemContext.InsertStringToEventsTable("LineModem play the message " + m_strAckAndResetMsg);

                        m_reader.SpeakAsync(m_strAckAndResetMsg);
                    }
                    else
                    {
                        m_lineModemContext.InsertStringToEventsTable("LineModem play the message " + m_strJustAckMsgNoReset);
                        m_reader.SpeakAsync(m_strJustAckMsgNoReset);
                    }

                    }
                    catch (Exception)
                    {
                        // If the test throws, for example because GetOperator returns null, the
                        // prompt without the * option is spoken instead.
                        m_reader.SpeakAsync(m_strJustAckMsgNoReset);
                    }
                    
                    // Checks every 500 ms. Once a key is present all speech is cancelled;
                    // SpeakCompleted is still raised for the cancelled prompt, and that clears the
                    // flag and ends the loop. A key already present before the prompt starts cuts
                    // it off almost at once.
                    do
                    {
                        Thread.Sleep(500);
                        
                        if (!String.IsNullOrWhiteSpace(m_strKeyPressedReturnValueFromModem))
                        {
 
                            ErrorHandler.DebugMessage("LineModem start of CANCEL the Ack reset message");
                            m_reader.SpeakAsyncCancelAll();

                            Thread.Sleep(100);
                        ErrorHandler.DebugMessage("LineModem STOP of CANCEL the Ack reset message");
                        }
                    } while (m_bMsgToAckReplyEtcCurrentllyPlaying);
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
            }
        }
        /// <summary>
        /// Clears the playing flag before handing the token back, so the spin loop and the next
        /// play call see a consistent state.
        /// </summary>
        private void reader_SpeakAckResetMessageCompleted(object sender, SpeakCompletedEventArgs e)
        {
            ErrorHandler.DebugMessage("LineModem Line moden reader_SpeakAckResetMessageCompleted");
            m_reader.Dispose();
            m_reader = null;

            m_bMsgToAckReplyEtcCurrentllyPlaying = false;

            ErrorHandler.DebugMessage("LineModem In function reader_SpeakAckResetMessageCompleted Doing set to m_EventSyncPlayMsg");
            m_EventSyncPlayMsg.Set();
        }

        /// <summary>
        /// Returns as soon as the speech is queued. Any following play call then blocks on the
        /// token until this utterance completes, which keeps the message and its prompt in order.
        /// </summary>
        private void PlayMsgByGivenString(string strMessageToPlay)
        {
            try
            {
                ErrorHandler.DebugMessage("LineModem In function PlayMsgByGivenString before wait");
                // int.MaxValue milliseconds is about 24.8 days, so this timeout branch is
                // practically never reached.
                if (m_EventSyncPlayMsg.WaitOne(int.MaxValue) == false)
                {
                    ErrorHandler.DebugMessage("LineModem In function PlayMsgByGivenString failed to catch the event m_EventSyncPlayMsg back to preliminary");
                    m_lineModemContext.SetNewState(new Preliminary());
                    m_lineModemContext.InitializeModem();
                    return;
                }

                ErrorHandler.DebugMessage("LineModem In function PlayMsgByGivenString After wait");

                ErrorHandler.DebugMessage("LineModem  Play MSG by given string the message is " + strMessageToPlay);
                m_lineModemContext.InsertStringToEventsTable("LineModem In PlayVoice play the message " + strMessageToPlay + "To user " + m_lineModemContext.GetTelNumber());

                m_reader = new SpeechSynthesizer();
                m_reader.Rate = m_nRate;
                m_reader.Volume = m_nVolume;
                m_reader.SelectVoiceByHints(VoiceGender.Female);
                m_reader.SpeakCompleted += new EventHandler<SpeakCompletedEventArgs>(reader_SpeakCompleted);
                m_reader.SpeakAsync(strMessageToPlay);
            }
            catch(Exception e)
            {
                ErrorHandler.DebugMessage("LineModem  in Play voice, Failed to play the message " + e.ToString());
            }
        }
        /// <summary>
        /// Runs the polling loop on a pool thread. It stops when the sentinel is seen or when the
        /// context's GetState no longer returns this instance.
        /// </summary>
        private void GetUserInput()
        {
            Task.Factory.StartNew(() =>
            {
                ErrorHandler.DebugMessage("LineModem START of Get User Data thread");
                m_strKeyPressedReturnValueFromModem = string.Empty;

                try
                {
                    do
                    {
                        GetLineModemStatusMsg();
                    }
                    while (m_strKeyPressedReturnValueFromModem != m_strModemIsNotConnected && m_lineModemContext.GetState() == this);

                    ErrorHandler.DebugMessage("LineModem In play voice Modem is not connected End the call and stop all play messages");

                    // Cancelling raises SpeakCompleted, which hands back the token and clears the
                    // playing flag, so the player thread wakes and reaches the sentinel case.
                    // m_reader is null between utterances; the exception that raises here is
                    // caught and logged below.
                    m_reader.SpeakAsyncCancelAll();

                }
                catch (Exception e)
                {
                    ErrorHandler.DebugMessage("LineModem in PlayVoice state, Exception in get line modem status" + e.ToString());
                }

                ErrorHandler.DebugMessage("LineModem End of Get User Data thread");
            });
        }

        /// <summary>
        /// Outer loop over messages and inner loop over keys. bProcessEnded stops further messages,
        /// and bBreakLoop leaves the current one.
        /// </summary>
        private void PlayTheVoice()
        {
            try
            {
                int nCurrentIndex = 0;
                bool bProcessEnded = false;
                // Each entry's key is a house id string and its value is the message text.
                foreach(var keyValue in m_lineModemContext.GetMessagesDictionary())
                {
                    if (bProcessEnded == true)
                    {
                        break;
                    }

                    ++nCurrentIndex;
                    // For key "3" and value "Fire" this builds "alarm message from house 3 .Fire".
                    string strMsgToPlay = string.Format("alarm message from {0} .", GetHouseName(keyValue.Key));
                    strMsgToPlay += keyValue.Value; 

                    PlayMsgByGivenString(strMsgToPlay);

                    // Waits for the token, so the prompt starts only after the message has
                    // finished.
                    PlayMsgToAckReplyEtc(keyValue.Key);
                    bool bBreakLoop = false; 
                    do
                    {
                        switch (m_strKeyPressedReturnValueFromModem)
                        {
                            case "*":
                                {
                                    // The key is cleared so the inner loop does not handle it
                                    // again.
                                    m_strKeyPressedReturnValueFromModem = string.Empty;
                                    m_nNumberOfTimesWesoundAckMsg = 0;
                                    ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@@@@@ received *******");
                                    m_EventIsThereIsDataToHandle.Set();
                                    // The key * triggers a reset only for a non-null operator
                                    // whose ResetMaster converts to true, and never for house "0".
                                    // Otherwise the caller hears the not-authorized message and
                                    // stays on the same message.
                                    if ((m_lineModemContext.GetOperator() != null) && Convert.ToBoolean(m_lineModemContext.GetOperator().ResetMaster) && !keyValue.Key.Equals("0"))
                                    {
                                        ErrorHandler.DebugMessage("LineModem Doing reset alarm to house " + GetHouseName(keyValue.Key));
                                        ErrorHandler.DebugMessage("LineModem Send messgage to reset alarm for house number " + keyValue.Key);

                                        PlayMsgByGivenString(m_strSendingMessageToResetAlarm + GetHouseName(keyValue.Key));

                                        // Runs in the background, so the call goes on without
                                        // waiting for the reset reply.
                                        SendMsgToResetAlarm(keyValue.Key);
                                        bBreakLoop = true;
                                        // nCurrentIndex is 1-based, so with 3 messages the third
                                        // one matches Count() and triggers the closing
                                        // announcement.
                                        if (m_lineModemContext.GetMessagesDictionary().Count() == nCurrentIndex)
                                        {
                                            ErrorHandler.DebugMessage("LineModem usert pressed No more alarms to report");
                                            PlayMessageNoMoreAlarmsInTheSystem();
                                        }
                                    }
                                    else
                                    {
                                        ErrorHandler.DebugMessage("LineModem received request to reset alarm But user is not authorized");
                                        PlayMsgByGivenString(m_strUserNotAuthorized);
                                    }
                                    break;
                                }
                            // The key is not cleared here. It stays "1" until the polling task's
                            // next keypressed value replaces it.
                            case "1":
                                {
                                     ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@@@ received 1111111111");
                                    m_nNumberOfTimesWesoundAckMsg = 0;
                                    m_EventIsThereIsDataToHandle.Set();
                                    PlayMsgByGivenString(strMsgToPlay);
                                    PlayMsgToAckReplyEtc(keyValue.Key);
                                    break;
                                }
                            case "9":
                                {
                                    m_nNumberOfTimesWesoundAckMsg = 0;
                                    m_EventIsThereIsDataToHandle.Set();
                                    ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@ received 999999999999");
                                    bBreakLoop = true;
                                    if (m_lineModemContext.GetMessagesDictionary().Count() == nCurrentIndex)
                                    {
                                        ErrorHandler.DebugMessage("LineModem No more alarms to report");
                                        PlayMessageNoMoreAlarmsInTheSystem();
                                    }
                                    break;
                                }
                            case "0":
                                {
                                    ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@ received 00000000000000000  doing end call");
                                    bBreakLoop = true;
                                    PlayMsgByGivenString("End call.");
                                    // Gives the queued "End call." about 3 s to be heard before
                                    // Init hangs up.
                                    System.Threading.Thread.Sleep(3000);
                                    bProcessEnded = true;
                                    break;
                                }
                            // This label must match m_strModemIsNotConnected. The line has already
                            // dropped, so nothing is spoken.
                            case "ModemIsNotConnected":
                                {
                                    ErrorHandler.DebugMessage("LineModem  Modem changed state it is not connected any more");
                                    bBreakLoop = true;
                                    bProcessEnded = true;
                                    break;
                                }
                            // Reached when there is no key, for "#", and for any unhandled value.
                            default:
                                {
                                    ErrorHandler.DebugMessage("@@@@@@@@@@@  Counter value is " + m_nWaitBeforeRePlayMsgToAckReplyEtc);
                                    // Success means the token was free, so nothing is speaking.
                                    // The WaitOne consumed it, so it is set again at once.
                                    if (m_EventSyncPlayMsg.WaitOne(10) == true)
                                    {
                                        ErrorHandler.DebugMessage("LineModem  In The default case event m_EventSyncPlayMsg is signaled ");
                                        ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@  There is no current active message");
                                        ErrorHandler.DebugMessage("LineModem In The default case event m_EventSyncPlayMsg doing set to the event ");
                                        m_EventSyncPlayMsg.Set();
                                        Thread.Sleep(500);
                                        m_nWaitBeforeRePlayMsgToAckReplyEtc++;

                                        // Roughly every 10 idle passes of about 510 ms each, that
                                        // is about 5 s, the prompt is replayed.
                                        if (m_nWaitBeforeRePlayMsgToAckReplyEtc % 10 == 0)
                                        {
                                            ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@ We are inside reply AckMsg counter value is " + m_nWaitBeforeRePlayMsgToAckReplyEtc);
                                            PlayMsgToAckReplyEtc(keyValue.Key);
                                            m_nNumberOfTimesWesoundAckMsg++;
                                            ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@@@@@@ NumberOfTimesWesoundAckMsg " + m_nNumberOfTimesWesoundAckMsg);

                                            // prevent to endless acknowlage the message (in case problem in the equipment).
                                            if (m_nNumberOfTimesWesoundAckMsg > 3)
                                            {
                                                // With no key pressed, the 4th replay makes the
                                                // count 4, which is more than 3, so the call is
                                                // ended.
                                                bBreakLoop = true;
                                                ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@@ breaking the while loop m_nNumberOfTimesWesoundAckMsg is " + m_nNumberOfTimesWesoundAckMsg);
                                                ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@@@ Sound message End Call");
                                                PlayMsgByGivenString("End call.");
                                                System.Threading.Thread.Sleep(3000);
                                                bProcessEnded = true;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // The token is held, so an utterance is still playing; the
                                        // loop spins with only the 10 ms wait.
                                        ErrorHandler.DebugMessage("LineModem In The default case event m_EventSyncPlayMsg Is not signaled ");
                                        ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@@@ We are during the Play message, Do nothing");
                                    }

                                    break;
                                }
                        }
                    } while (bBreakLoop == false);
                }
                ErrorHandler.DebugMessage("LineModem@@@@@@@@@@@@@@@@@@@@@@@@@@ Finished to play the messages hang out the call");
                // Reached after the last message or when bProcessEnded is set, whatever the
                // reason.
                Init();
           }
            catch(Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
        }

        /// <summary>
        /// Speaks the closing announcement. No completion handler is attached, so the token is not
        /// handed back; instead the 4-second sleep gives the speech time to play before the caller
        /// moves on to Init.
        /// </summary>
        private void PlayMessageNoMoreAlarmsInTheSystem()
        {
            try
            {
                if (m_EventSyncPlayMsg.WaitOne(60000) == false)
                {
                    ErrorHandler.ErrorMessage("LineModem in PlayMessageNoMoreAlarmsInTheSystem Failed to catch the event m_EventSyncPlayMsg back to preliminary");
                    m_lineModemContext.SetNewState(new Preliminary());
                    m_lineModemContext.InitializeModem();
                    return;
                }

                    m_reader = new SpeechSynthesizer();
                    m_reader.Rate = m_nRate;
                    m_reader.Volume = m_nVolume;
                    m_reader.SelectVoiceByHints(VoiceGender.Female);
                    m_reader.SpeakAsync("No more alarms messages, end call.");
                    m_lineModemContext.InsertStringToEventsTable("LineModem play the message, No more alarms messages, end call. ");
                    System.Threading.Thread.Sleep(4000);
            }
            catch(Exception e)
            {
                ErrorHandler.ProcessException(e); 
            }
        }

        /// <summary>
        /// Handler for messages started by PlayMsgByGivenString. Unlike the prompt handler, it
        /// leaves the playing flag alone.
        /// </summary>
        private void reader_SpeakCompleted(object sender, SpeakCompletedEventArgs e)
        {
            ErrorHandler.DebugMessage("LineModem  reader_SpeakCompleted  (The alarm message has the event of complete)");
            m_reader.Dispose();
            m_reader = null;

            ErrorHandler.DebugMessage("LineModem In function reader_SpeakCompleted m_EventSyncPlayMsg doing set to the event ");
            m_EventSyncPlayMsg.Set();
        }

        /// <summary>
        /// Sends the end-call request to the power board, logs the hang-up in the events table,
        /// switches the context to Preliminary and reinitializes the modem.
        /// </summary>
        private void Init()
        {
            _request = MyResources.PrepareLineModemEndCall();

            Preliminary preliminaryInitState;
            ErrorHandler.DebugMessage("LineModem Inside PlayVoice state and before sending Dial terminate to the modem.");
            try
            {
                XmlDocument response = PowerSyncConnector.Send(Keyword + "$1", _request);
                ErrorHandler.DebugMessage("LineModem Dial terminate response from power board " + response.InnerXml);
            }
            catch (Exception ex)
            {
                // A failed end-call send is only logged; the state is still reset below.
                ErrorHandler.ErrorMessage("LineModem Get exception when Sending LineModem Status request to power board " + ex.ToString());
            }

            m_lineModemContext.InsertStringToEventsTable("LineModem sending end call to " + m_lineModemContext.GetTelNumber());
            ErrorHandler.DebugMessage("LineModem Back to preliminary from Play voice");
            preliminaryInitState = new Preliminary();
            m_lineModemContext.SetNewState(preliminaryInitState);
            m_lineModemContext.InitializeModem();
        }

        /// <summary>
        /// Call for reset alarm thought sync connector.
        /// </summary>
        private void SendMsgToResetAlarm(string strControllerID)
        {
            // Runs fire-and-forget; failures are logged and never reach the caller.
            Task.Factory.StartNew(() =>
            {
                ErrorHandler.DebugMessage("LineModem send message to reset alarm to house" + GetHouseName(strControllerID));
                string request = MyResources.PrepareAlarmCommand(strControllerID);
                try
                {
                    ErrorHandler.DebugMessage("LineModem Because of user request delete all Active alarms that are connected to controller number " + strControllerID);
                    // House "0" goes to the power board through PowerSyncConnector with id "1" in
                    // place of PutIDHere. Any other id goes through SyncConnector; id "4", for
                    // example, becomes target "CommIIcommand$4".
                    if (strControllerID == "0")
                    {
                        request = request.Replace("PutIDHere", "1");

                        ErrorHandler.DebugMessage("LineModem send Reset alarm to Power board");
                        PowerSyncConnector.Send("CommIIcommand$1", request);
                        ErrorHandler.DebugMessage("LineModem send Reset alarm The request is " + request);
                    }
                    else
                    {
                        request = request.Replace("PutIDHere", strControllerID);

                        ErrorHandler.DebugMessage("LineModem send Reset alarm to Controller " + GetHouseName(strControllerID));
                        SyncConnector.Send("CommIIcommand$" + strControllerID, request);
                        ErrorHandler.DebugMessage("LineModem send Reset Alarm to controller The request is " + request);
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
            });
        }

        #endregion // private functions
    }
}
