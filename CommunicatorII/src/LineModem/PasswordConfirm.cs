/*
 * Handles the password step of an incoming call on the line modem: a caller types a PIN on the
 * phone keypad, ending it with *. DoAction starts a background task that keeps polling the power
 * board for modem status and key presses, appending keys to a shared string. It then speaks a
 * prompt and runs a checking loop on the calling thread, which tests the string about once a
 * second. A PIN that matches an operator leads to PlayVoice, or ends the call if there are no
 * alarm messages. Three wrong PINs, about 30 seconds without a finished entry, or a disconnect end
 * the call or go back to Preliminary.
 */
using CommunicatorIICommon;
using System;
using System.Xml;
using System.Linq;
using System.Threading;
using System.Collections.Generic;
using System.Speech.Synthesis;
namespace CommunicatorII.LineModem
{
    public class PasswordConfirm : LineModemState
    {
        #region Local Members

        /// <summary>
        /// Prefix of the target passed to PowerSyncConnector.Send; both the status poll and the
        /// end-call request send to it with "$1" appended.
        /// </summary>
        private String Keyword = "LineModemStatus";

        private String _request;
        private String _requestGetLineModemStatus;
        /// <summary>
        /// Holds the last key mapped from the modem, or the m_strModemIsNotConnected marker, which
        /// stops the polling task.
        /// </summary>
        string m_strKeyPressedReturnValueFromModem = String.Empty;
        /// <summary>
        /// Polling task keeps running while this is true and the context still has this object as
        /// its state.
        /// </summary>
        bool   m_bIsContinueGetUserInputThread = true;
        /// <summary>
        /// Written by the polling task and by the checking loop, so most writes take
        /// m_lockPasswordInserted. On disconnect it is set to the marker string instead of digits.
        /// </summary>
        string m_strPasswordInserted = String.Empty;
        private readonly object m_lockPasswordInserted = new object();

        SpeechSynthesizer m_reader;
        /// <summary>
        /// Starts signalled so the first spoken message doesn't wait; reader_SpeakCompleted signals
        /// it again, so only one message is spoken at a time.
        /// </summary>
        AutoResetEvent m_EventSyncPlayMsg = new AutoResetEvent(true);

        private LineModemContext m_lineModemContext;  // The main context of this state machine.

        /// <summary>
        /// Starts signalled; the checking loop signals it every second, and each appended key first
        /// waits on it for up to 5 seconds, pacing input to the checker.
        /// </summary>
        AutoResetEvent m_EventIsThereIsDataToHandle = new AutoResetEvent(true);
        /// <summary>
        /// Marker value compared against both the key field and the password string to detect that
        /// the call dropped.
        /// </summary>
        string m_strModemIsNotConnected = "ModemIsNotConnected";


        #endregion
        /// <summary>
        /// default constructor
        /// </summary>
        public PasswordConfirm()
        {
            // Context stays null until DoAction supplies it, so no other method may run before
            // DoAction.
            m_lineModemContext = null;
            m_bIsContinueGetUserInputThread = true;
            m_strPasswordInserted = String.Empty;
            ErrorHandler.DebugMessage("LineModem Inside constructor of PasswordConfirm state");
        }

        /// <summary>
        /// override the DoAction function 
        /// </summary>
        /// <param name="_lineModemContextState"></param>
        /// <returns></returns>
        public override bool DoAction(LineModemContext _lineModemContextState)
        {
            ErrorHandler.DebugMessage("LineModem Inside DoAction of PasswordConfirm");
            // Order matters: input polling starts before the prompt is spoken, so keys pressed
            // during the prompt are still captured; CheckInsertedPassword then blocks until the
            // state is left.
            m_lineModemContext = _lineModemContextState;
            GetUserInput();
            PlayPasswordMessage();
            CheckInsertedPassword();
            return true;
        }

        bool IsFullPasswordInserted()
        {
            // Removes the trailing * terminators and compares the rest with each operator's
            // PinCode, so "1234*" is checked as "1234". The trimmed value is written back into the
            // shared string.
            ErrorHandler.DebugMessage("LineModem In PasswordConfirm check the string of length " + m_strPasswordInserted.Length);
            //Remove the * at the end
            lock (m_lockPasswordInserted) { m_strPasswordInserted = m_strPasswordInserted.TrimEnd('*'); }
            DbOperators lstOperators = ObjectFactory.CreateType<DbOperators>();
            foreach (OperatorsTable operatorObj in lstOperators)
            {
                if (operatorObj.PinCode == m_strPasswordInserted)
                {
                    ErrorHandler.DebugMessage("LineModem In PasswordConfirm IsFullPasswordInserted return true");
                    // The first matching operator is stored on the context and the search stops.
                    m_lineModemContext.SetOperator(operatorObj);
                    return true;
                }
            }
            ErrorHandler.DebugMessage("LineModem In PasswordConfirm IsFullPasswordInserted return false");
            // On no match, a wrong-password record is written to the events table before returning
            // false.
            m_lineModemContext.InsertStringToEventsTable("LineModem In Confirm password state wrong password inserted");

            return false;

        }

        void CheckInsertedPassword()
        {
            
            // Set only when PlayVoice took over; it decides below whether to go back to
            // Preliminary.
            bool bIsMovedToPlayMsgState = false;
            // Counts one-second passes without a finished entry; the loop runs while it is at most
            // 30, so about 31 seconds of silence end the call.
            int iCounterForNothingReceived = 0;
            int iCounterForWrongPasswords = 0;
            ErrorHandler.DebugMessage("LineModem Inside the do while loop to check Pass");
            do
            {
                ErrorHandler.DebugMessage("LineModem ^^^^^^^^^^  inside func pass length is " + m_strPasswordInserted.Length);
                // The polling task writes the marker into the password string when the modem
                // reports a status other than incoming call.
                if (m_strPasswordInserted == m_strModemIsNotConnected)
                {
                    ErrorHandler.DebugMessage("LineModem In PasswordConfirm, CheckInsertedPassword BUT modem disconnected go back to preliminary state ");
                    break;
                }
                // An entry counts as finished only when it is longer than two characters and ends
                // in *: "12*" is checked, while "1*" is not and keeps growing.
                if ((m_strPasswordInserted.Length > 2) && (m_strPasswordInserted[m_strPasswordInserted.Length - 1] == '*'))
                {
                    ErrorHandler.DebugMessage("LineModem In PasswordConfirm, Received the * check the password");
                    iCounterForNothingReceived = 0;
                    // Counts every checked entry, right or wrong; on the third wrong one the call
                    // is ended.
                    iCounterForWrongPasswords++;
                    if (IsFullPasswordInserted())
                    {
                        // Stops the polling task before the messages are built and a new state
                        // takes over.
                        m_bIsContinueGetUserInputThread = false;
                        BuildTheMessages();
                        Dictionary<string, string> dictForMsgsToSend = m_lineModemContext.GetMessagesDictionary();
                        if (dictForMsgsToSend != null && dictForMsgsToSend.Count > 0)
                        {
                            ErrorHandler.DebugMessage("LineModem In PasswordConfirm, Move to playMesage state ");
                            LineModemState playVoice = new PlayVoice();
                            m_lineModemContext.SetNewState(playVoice);
                            // PlayVoice runs on this same thread, so this loop resumes only after
                            // PlayVoice's DoAction returns.
                            playVoice.DoAction(m_lineModemContext);
                            bIsMovedToPlayMsgState = true;
                        }
                        else
                        {
                            ErrorHandler.DebugMessage("LineModem In PasswordConfirm, Send end call, There are no alarms messages");
                            PlayMsgByGivenString("No alarms messages End call");
                            SendMsgEndCall();
                        }

                        ErrorHandler.DebugMessage("LineModem In PasswordConfirm, after playing the message to the user and now we finished the thread work");
                        break;
                    }
                    else
                    {
                        //Password inserted not valid
                        if (iCounterForWrongPasswords >= 3)
                        {
                            ErrorHandler.DebugMessage("LineModem In PasswordConfirm, Number of try to insert password is more then 3");
                            PlayMsgByGivenString("Wrong password inserted for the third time end the call");
                            SendMsgEndCall();
                            break;
                        }
                        else
                        {
                            ErrorHandler.DebugMessage("LineModem In PasswordConfirm, user inserted wrong password for the " + iCounterForWrongPasswords);
                            // Clears the entry under the lock so the next attempt starts fresh
                            // while the retry prompt plays.
                            lock (m_lockPasswordInserted) { m_strPasswordInserted = String.Empty; }
                            PlayMsgByGivenString("Wrong password inserted,  please retry");
                        }
                        
                    }
                }
                ErrorHandler.DebugMessage("LineModem In PasswordConfirm, Set the event m_EventIsThereIsDataToHandle");
                // Lets the polling task add its next key; without this each key waits the full 5
                // seconds.
                m_EventIsThereIsDataToHandle.Set();
                Thread.Sleep(1000);
                iCounterForNothingReceived++;
            }
            while(iCounterForNothingReceived <= 30 );

            // Only reached by running out of time, since every break leaves the counter at 30 or
            // less.
            if (iCounterForNothingReceived > 30)
            {
                ErrorHandler.DebugMessage("LineModem In PasswordConfirm, Counter is 30 no password inserted end call" );
                PlayMsgByGivenString("No password inserted End call");
                SendMsgEndCall();
            }
            ErrorHandler.DebugMessage("LineModem In PasswordConfirm, After the checking password loop, ending this thread. value of bIsMovedToPlayMsgState is " + bIsMovedToPlayMsgState);

            //Only move to playback msgs will leave the m_bIsContinueGetUserInputThread = true;
            if (bIsMovedToPlayMsgState == false)
            {
                m_bIsContinueGetUserInputThread = false;
                ErrorHandler.DebugMessage("LineModem Back to preliminary from password confirm");
                // Any exit other than PlayVoice (disconnect, timeout, three wrong PINs, no
                // messages) returns the context to Preliminary and reinitializes the modem.
                m_lineModemContext.SetNewState(new Preliminary());
                m_lineModemContext.InitializeModem();
            }
        }
        /// <summary>
        /// Build the message until full dictionary
        /// </summary>
        void BuildTheMessages()
        {
            // Collects every active alarm; if none exist or building fails, the context's messages
            // are not updated here, and the caller decides by the context's dictionary.
            DbActiveAlarmsExtended lstActiveAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
            AlarmsMessages alarmMessageObj = new AlarmsMessages();
            foreach (ActiveAlarmsTable activeAlarm in lstActiveAlarms)
            {
                alarmMessageObj.Add(activeAlarm);
            }
            ErrorHandler.DebugMessage("LineModem In PasswordConfirm Build the messages dictionary");

            if (alarmMessageObj.bIsEmpty() == false)
            {
                Dictionary<string, string> dictAlarmsToSendNotDivided;
                // On failure an error is logged and the method returns without updating the
                // context.
                if (alarmMessageObj.BuildMessagesDividedToControllers(out dictAlarmsToSendNotDivided) == false)
                {
                    ErrorHandler.ErrorMessage("LineModem Failed to Get Messages for Incoming calls");
                    return;
                }
                m_lineModemContext.UpdateMessagesWhenHavingIncomingCall(dictAlarmsToSendNotDivided);
            }
        }

        void GetLineModemStatusMsg()
        {
            ErrorHandler.DebugMessage("LineModem In PasswordConfirm, send modem status to get user request.");
            // Builds the status request anew on each poll before sending it.
            _requestGetLineModemStatus = MyResources.PrepareLineModemStatus();
            InitGetLineModemStatus();

        }

        void InitGetLineModemStatus()
        {
            try
            {
                // Only the first "properties" element is read; each child is one name/value
                // property.
                XmlDocument MyConnector = PowerSyncConnector.Send(Keyword + "$1", _requestGetLineModemStatus);
                XmlNodeList Nodes = MyConnector.GetElementsByTagName("properties");
                if (Nodes.Count == 0)
                {
                    return;
                }
                XmlNode PropertiesNode = Nodes[0];
                if (PropertiesNode.ChildNodes.Count == 0)
                {
                    ErrorHandler.DebugMessage("LineModem Inside PasswordConfirm Error Getting modem status and key pressed by the user");
                    return;
                }
                foreach (XmlNode Property in PropertiesNode.ChildNodes)
                {
                    // A bad property is logged and skipped so the rest are still handled; a
                    // disconnect stops the loop early.
                    try
                    {
                        ProcessProperty(Property);
                        if (m_strKeyPressedReturnValueFromModem == m_strModemIsNotConnected)
                            break;
                    }
                    catch (Exception ex)
                    {
                        ErrorHandler.ProcessException(ex);
                    }
                }
            }
            catch (Exception exp)
            {
                ErrorHandler.DebugMessage("LineModem Get exception when Sending LineModem Status request to power board " + exp.ToString());
            }
        }

        void ProcessProperty(XmlNode property)
        {
            String SEARCH_STR1 = "name";
            if (property.Attributes == null)
            {
                return;
            }
            XmlAttribute Attr1 = property.Attributes[SEARCH_STR1];

            // Missing name or value attributes become empty strings, and a blank value ends
            // processing of this property.
            string propertyName = (Attr1 != null) ? Attr1.Value : String.Empty;
            XmlAttribute Attr3 = property.Attributes["value"];

            string propertyValue = (Attr3 != null) ? Attr3.Value : String.Empty;
            if (String.IsNullOrWhiteSpace(propertyValue))
                return;
            if (propertyName == "modemstatus")
            {
                // Both sides go through Convert.ToInt32, so a non-numeric status throws and is
                // caught by the loop in InitGetLineModemStatus.
                if (Convert.ToInt32(propertyValue) != Convert.ToInt32(ModemStatus.L_MDM_INCOMMING_CALL))
                {
                    ErrorHandler.DebugMessage("LineModem In PasswordConfirm state, we received modem status not connected.");
                    m_strKeyPressedReturnValueFromModem = m_strModemIsNotConnected;
                    // Writes the marker into the password string without the lock so the checking
                    // loop sees it and exits.
                    m_strPasswordInserted = m_strModemIsNotConnected;
                    ErrorHandler.DebugMessage("LineModem In PasswordConfirm state, we received modem status not connected and value of m_strKeyPressedReturnValueFromModem is ." + m_strKeyPressedReturnValueFromModem);
                    return;
                }
            }

            if (propertyName == "keypressed")
            {
                // Key codes map as 10 to "0", 11 to "*" and 12 to "#"; any other non-zero value is
                // appended as given, and "0" is ignored.
                if (propertyValue == "10")
                {
                    // Waits up to 5 seconds for the checking loop to signal before appending, then
                    // appends whether or not it signalled.
                    m_EventIsThereIsDataToHandle.WaitOne(5000);
                    m_strKeyPressedReturnValueFromModem = "0";
                    lock (m_lockPasswordInserted) { m_strPasswordInserted = m_strPasswordInserted + m_strKeyPressedReturnValueFromModem; }
                }
                else if (propertyValue == "11")
                {
                    m_EventIsThereIsDataToHandle.WaitOne(5000);
                    m_strKeyPressedReturnValueFromModem = "*";
                    lock (m_lockPasswordInserted) { m_strPasswordInserted = m_strPasswordInserted + m_strKeyPressedReturnValueFromModem; }
                }
                else if (propertyValue == "12")
                {
                    m_EventIsThereIsDataToHandle.WaitOne(5000);
                    m_strKeyPressedReturnValueFromModem = "#";
                    lock (m_lockPasswordInserted) { m_strPasswordInserted = m_strPasswordInserted + m_strKeyPressedReturnValueFromModem; }
                }
                else if (propertyValue == "0")
                {
                    ErrorHandler.DebugMessage("LineModem @@@@@@@@@@@@@@@@@@  Received nothing Ignore");
                }
                else if(propertyValue != String.Empty )
                {
                    m_EventIsThereIsDataToHandle.WaitOne(5000);
                    lock (m_lockPasswordInserted) { m_strPasswordInserted = m_strPasswordInserted + propertyValue; }
                }
                
                ErrorHandler.DebugMessage("LineModem @@@@@@@@@@@@@@@@@@   password length pressed by user is " + m_strPasswordInserted.Length);
                

            }

        }
        /// <summary>
        /// Speak the given message to the caller.
        /// </summary>
        void PlayMsgByGivenString(string strMessageToPlay)
        {
            ErrorHandler.DebugMessage("LineModem PasswordConfirm In function PlayMsgByGivenString before wait the string is " + strMessageToPlay);
            // Waits until any earlier message has finished; Int32.MaxValue milliseconds is about
            // 24 days, so in practice it waits.
            m_EventSyncPlayMsg.WaitOne(Int32.MaxValue);
            ErrorHandler.DebugMessage("LineModem PasswordConfirm In function PlayMsgByGivenString After wait");
            ErrorHandler.DebugMessage("LineModem PasswordConfirm Line moden Play MSG by given string");

            
            // A new synthesizer is made for each message and disposed in reader_SpeakCompleted,
            // which also stores null here.
            m_reader = new SpeechSynthesizer();

            int intlispeed;
            int intlivolume;

            // Defaults (rate -2, full volume) apply when there are no alarm settings rows.
            intlispeed = -2;
            intlivolume = 100;

            DbAlarmSettings lstAlarmsSettings = ObjectFactory.CreateType<DbAlarmSettings>();
            if (lstAlarmsSettings.Count() > 0)
            {
                try
                {
                    intlispeed = Convert.ToInt32(lstAlarmsSettings.GetDataTable().Rows[0]["VoiceSpeachSpeed"]);
                    intlispeed = intlispeed.GetRealSpeechSpeed();
                    // The stored volume is scaled by 10, so a setting of 7 gives volume 70. If
                    // reading fails partway, values read before the failure are kept.
                    intlivolume = Convert.ToInt32(lstAlarmsSettings.GetDataTable().Rows[0]["LineOutVolume"]);
                    intlivolume = intlivolume * 10;
                }
                catch (Exception exp)
                {
                    ErrorHandler.ProcessException(exp);
                }
            }

            m_reader.Rate = intlispeed;  // Range: -10 to 10.
            m_reader.Volume = intlivolume; // Range: 0 to 100.

            m_reader.SelectVoiceByHints(VoiceGender.Female);
            m_reader.SpeakCompleted += new EventHandler<SpeakCompletedEventArgs>(reader_SpeakCompleted);
            m_reader.SpeakAsync(strMessageToPlay);
            // Speaking is asynchronous; the 3-second sleep only delays the caller, and the next
            // message still waits on m_EventSyncPlayMsg.
            System.Threading.Thread.Sleep(3000);
        }

        void GetUserInput()
        {
            // Polls in a loop with no delay of its own; pacing comes only from the 5-second waits
            // in ProcessProperty and the time each status request takes.
            System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                ErrorHandler.DebugMessage("LineModem START of Get User Data thread");
                // Clears the previous key or disconnect marker so an earlier call's marker doesn't
                // stop polling at once.
                m_strKeyPressedReturnValueFromModem = String.Empty;
                do
                {
                    GetLineModemStatusMsg();

                    if (m_strKeyPressedReturnValueFromModem == m_strModemIsNotConnected)
                    {
                        ErrorHandler.DebugMessage("LineModem In PasswordConfirm Exit all threads and call to preliminary.");
                        // Copies the field first because reader_SpeakCompleted can set it to null
                        // on another thread; cancelling also raises SpeakCompleted, which releases
                        // the message lock.
                        SpeechSynthesizer reader = m_reader;
                        if (reader != null)
                            reader.SpeakAsyncCancelAll();
                        break;
                    }

                }
                while (m_bIsContinueGetUserInputThread && m_lineModemContext.GetState() == this);
                ErrorHandler.DebugMessage("LineModem PasswordConfirm End of Get User Data thread");
            });

        }
        /// <summary>
        /// Play password message, please enter alarms message password, then press * in the telephone device.
        /// </summary>
        void PlayPasswordMessage()
        {
            string strPlayText = "Confirm  password message, please enter password " +
                                 "to receive the alarm messages, finally press *. ";
            PlayMsgByGivenString(strPlayText);
        }

        /// <summary>
        /// Disposes the finished synthesizer and signals m_EventSyncPlayMsg; the catch signals it
        /// too, so a failure here can't block later messages.
        /// </summary>
        void reader_SpeakCompleted(object sender, SpeakCompletedEventArgs e)
        {
            try
            {

                ErrorHandler.DebugMessage("LineModem  PasswordConfirm reader_SpeakCompleted  ");
                m_reader.Dispose();
                m_reader = null;
                // Sync the threads.
                ErrorHandler.DebugMessage("LineModem In function PasswordConfirm reader_SpeakCompleted m_EventSyncPlayMsg doing set to the event ");
                m_EventSyncPlayMsg.Set();
            }
            catch (System.Exception exp)
            {
                ErrorHandler.ErrorMessage("LineModem Got exception But release the event m_EventSyncPlayMsg " + exp.ToString());
                // Sync the threads.
                m_EventSyncPlayMsg.Set();
            }
        }

        void SendMsgEndCall()
        {

            // Builds the end-call request and sends it to the same target as the status poll;
            // failures are only logged and the caller goes on.
            _request = MyResources.PrepareLineModemEndCall();
            ErrorHandler.DebugMessage("LineModem Inside PasswordConfirm state and before sending Dial terminate to the modem.");

            try
            {
                XmlDocument MyConnector = PowerSyncConnector.Send(Keyword + "$1", _request);
                ErrorHandler.DebugMessage("LineModem Dial terminate response from power board " + MyConnector.InnerXml);
            }
            catch (Exception exp)
            {
                ErrorHandler.DebugMessage("LineModem Get exception when Sending LineModem Status request to power board " + exp.ToString());
            }
        }

    }
}
