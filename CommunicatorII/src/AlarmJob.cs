/*
 * Runs one scheduled alarm cycle: it reads the disabled alarm types, the active alarms table and
 * the controllers' current snapshot, then reconciles them and sets the power board LED to red or
 * off depending on whether any alarms remain. Before that it may send a daily test message to
 * operators. After each cycle it may speak a summary of all active alarms through the speech
 * synthesizer. The cycle and the spoken output coordinate with the modem through shared flags and
 * the event_syckRamkol wait handle on Ccounter.Instance. Execute must assign the three collection
 * fields before the reconciling methods run, because those methods read them without null checks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using CommunicatorIICommon;
using Quartz;
using System.Speech.Synthesis;

namespace CommunicatorII
{
    /// <summary>
    /// AlarmJob instance will be converted to thread and will run with quartz scheduler 
    /// </summary>
    public class AlarmJob : IJob
    {

        /// <summary>
        /// Current sanpshot from controllers
        /// </summary>
        private RawAlarmsProcessed _newAlarms;

        /// <summary>
        /// Current alarms in the system , the source is the db data base
        /// </summary>
        private DbActiveAlarmsExtended _activeAlarms;

        /// <summary>
        /// Current disabled alarms disabled by the chmod . source - db data base
        /// </summary>
        private DbDisabledAlarmsExtended _dbDisabledAlarms;


        /// <summary>
        /// Static so the "test already sent" state is kept between job runs. Each run may use a new
        /// AlarmJob instance, and without this the test message would go out on every cycle inside
        /// the send window.
        /// </summary>
        static private bool bAlreadySentAlarmTestMsg;
        /// <summary>
        /// Created anew for each playback in PlayMsgByGivenString, and disposed in
        /// reader_SpeakCompleted once speaking ends.
        /// </summary>
        private SpeechSynthesizer m_synth;

        /// <summary>
        /// Remove from the newalarms all the alarms that are disabled
        /// Do not add them to the active alarms table. 
        /// </summary>
        public void RemoveNewDisabledAlarms()
        {
            // Filters the snapshot in place. Any new alarm whose type matches an entry in the
            // disabled list is dropped before reconciliation, so it can never reach the active
            // table.
            _newAlarms.RemoveWhere((alarm) => _dbDisabledAlarms.ContainsSuitable(alarm.Type));
        }


        /// <summary>
        /// IScan house recieved alarm logger am sending ChmodAlarm to production.
        /// This alarm not cameing from the house, should be excluded from logics that delete alarm that has vanished.
        /// Also chmod alarm should not be exported throgh the xml file.
        /// Another alarm Comunnicator request for snapshot
        /// </summary>
        /// <param name="alarm"></param>
        /// <returns></returns>
        private bool IsAlarmCommingFromTheControllers(ActiveAlarmsTable alarm)
        {
            // Chmod alarms, snapshot requests and anything with house 0 are treated as locally
            // generated. RemoveVanishedActiveAlarms therefore never retires them just because the
            // controllers stopped reporting them.
            if (alarm.TypeId == (int)(HistoryTable.TypeOfAlarm.ChmodAlarm) || (alarm.TypeId == (int)(HistoryTable.TypeOfAlarm.CounterRequestSnapshot)) || (alarm.HouseId == 0))
            {
                // Not a controller alarm, so its absence from the snapshot means nothing.
                return false;
            }
            return true;
           
        }


        /// <summary>
        /// Refill the active alarms with current active alarms from the db.
        /// Go over the active alarms
        /// If they are not appear in the snapshot  meant the controller do not send them any more 
        /// and these alarms should bw move to the history trable as disabled by the controller.
        /// </summary>
        private void RemoveVanishedActiveAlarms()
        {
            // Execute has already stripped disabled types from the snapshot. So an active
            // controller alarm whose type is now disabled also looks vanished here, and it is
            // retired the same way.
            foreach (ActiveAlarmsTable a in _activeAlarms)
            {
                if (IsAlarmCommingFromTheControllers(a) && !_newAlarms.Contains(a))
                {
                    // Moves the alarm out of the active set, marked as disabled by the controller,
                    // because the current snapshot no longer contains it.
                    _activeAlarms.DisableAlarm(a, HistoryTable.DisabledMode.DisabledByController); 
                }
            }
        }


        /// <summary>
        /// If we have a valid alarm in the new alarm record and it is not disabled the its a new alarm
        /// Insert the alarms into the Active alarms(table = activealarms) in the dataabse following the logic for new alarm or existting alarm (update counter fielf)
        /// </summary>
        public void AddNewAlarmsToActive()
        {
            foreach (var newAlarm in _newAlarms)
            {
                // Skips disabled types again while inserting. This keeps a disabled alarm out of
                // the active table even if the snapshot was not filtered first.
                if (!_dbDisabledAlarms.ContainsSuitable(newAlarm.Type))
                {
                    // Either adds a new active row or updates the existing one for the same alarm.
                    _activeAlarms.InsertOrUpdateRawAlarm(newAlarm);
                }

            }
        }

        /// <summary>
        /// Builds the test text from untranslated header keys. SendTestAlarmMessage then runs it
        /// through ClassHeaderTranslations for each operator's language. For a farm named "North",
        /// the result is three lines: "Header_Sender:North", "Header_Date:&lt;current local
        /// time&gt;" and "Header_Test_Msg".
        /// </summary>
        private String BuiledTheTestString()
        {
            DBFarmName oToGetTheFarmName = ObjectFactory.CreateType<DBFarmName>();
            StringBuilder sbTestMessage = new StringBuilder();
            sbTestMessage.Append("Header_Sender");
            sbTestMessage.Append(':');
            sbTestMessage.Append(oToGetTheFarmName.FarmName);
            sbTestMessage.Append(Environment.NewLine);
            sbTestMessage.Append("Header_Date");
            sbTestMessage.Append(':');
            // Uses the current culture's default date format.
            sbTestMessage.Append(DateTime.Now.ToString());
            sbTestMessage.Append(Environment.NewLine);
            sbTestMessage.Append("Header_Test_Msg");

            return (Convert.ToString(sbTestMessage));
           
        }

        /// <summary>
        /// Sends the test message at most once per window. Each cycle it reads the configured time
        /// from the first alarm settings row and passes that time and that time plus 200 seconds to
        /// Extensions.TimeSuitable. While that call returns true, the first cycle sends and the
        /// later ones do nothing. Once it returns false, the static flag is cleared, so the next
        /// window sends again. For example, "08:00" gives a window end of 08:03:20 today.
        /// </summary>
        public void SendTestAlarmMessage()
        {
            try
            {
                DbOperators oToSendTheTestMessage      = ObjectFactory.CreateType<DbOperators>();
                DbAlarmSettings oToGetTheAlarmSettings = ObjectFactory.CreateType<DbAlarmSettings>();
                string strCommunicatorTime = string.Empty;
                // An empty settings table makes Rows[0] throw. That exception is caught by the
                // outer handler, which logs it and skips the test.
                strCommunicatorTime = Convert.ToString(oToGetTheAlarmSettings.GetDataTable().Rows[0]["Time"]);
                // The literal "disabled" turns the feature off for this cycle.
                if (strCommunicatorTime.Equals("disabled"))
                    return;

                DateTime timeToCheck;
                try
                {
                    timeToCheck = DateTime.Parse(strCommunicatorTime);
                }
                catch (Exception)
                {
                    // An unparseable time silently skips the test for this cycle without touching
                    // the flag.
                    return;
                }
                DateTime timeToCheckPlus = timeToCheck.AddSeconds(200);
                if (Extensions.TimeSuitable(strCommunicatorTime, timeToCheckPlus.ToString()))
                {
                    if (!bAlreadySentAlarmTestMsg)
                    {
                        // The flag is set before the loop, so a failure partway through the
                        // operator list does not cause a resend within the same window.
                        bAlreadySentAlarmTestMsg = true;
                        foreach (OperatorsTable operatorLine in oToSendTheTestMessage )
                        {
                            // Inactive operators are logged and skipped; only operators with a
                            // non-zero IsActive receive the test.
                            if (operatorLine.IsActive == 0)
                            {
                                CommunicatorIICommon.ErrorHandler.DebugMessage("DO not send test message to operator "+ operatorLine.Name + " He is not active", "SendTestAlarmMessage", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 212);
                                continue;
                            }
                            CommunicatorIICommon.ErrorHandler.DebugMessage("&&&&&&&&&&&&&&&&&&&&&&&&&  Send Alarm test message to operator " + operatorLine.Name, "SendTestAlarmMessage", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 215);
                            int col = ClassHeaderTranslations.GetColPositionByOperatorLanguage(operatorLine.Language);
                            // A fresh string is built for each operator, because the translation
                            // below rewrites it in place through ref.
                            string strTestMessage = BuiledTheTestString();
                            // If translation fails, the error is logged but the message is still
                            // sent as it stands.
                            if (!ClassHeaderTranslations.TranslateMessageByLanguageText(ref strTestMessage, col))
                            {
                                CommunicatorIICommon.ErrorHandler.ErrorMessage("Error translate message for operator " + operatorLine.Name, "SendTestAlarmMessage", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 221);
                            }
                            CommunicatorIICommon.ErrorHandler.DebugMessage("&&&&&&&&&&&&&&&&&&&&&&&&&  Send translated message to " + operatorLine.Name + "  " + strTestMessage, "SendTestAlarmMessage", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 223);
                            AsyncConectorJob.SendTranslatedMessage(operatorLine, Convert.ToString(strTestMessage), true);
                            CommunicatorIICommon.ErrorHandler.DebugMessage("&&&&&&&&&&&&&   After sending the messages", "SendTestAlarmMessage", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 225);
                        }
                    }
                }
                else
                {
                    // Leaving the window re-arms the test for the next time the window is reached.
                    bAlreadySentAlarmTestMsg = false;
                }
            }
            catch (Exception e)
            {
                CommunicatorIICommon.ErrorHandler.DebugMessage("Try to send Test alarm and got exception " + e.ToString(), "SendTestAlarmMessage", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 239);

            }
        }

        /// <summary>
        /// Quartz entry point for one cycle. Every step runs inside a try, so a failure is logged
        /// and the next scheduled run starts fresh. The finally block still gives queued voice
        /// output a chance to play.
        /// </summary>
        public void Execute(IJobExecutionContext context)
        {
            ErrorHandler.DebugMessage("Alarm Job one cycle.", "Execute", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 318);
     
            try
            {
                // Runs first and catches its own exceptions, so problems with the test message
                // never stop the alarm reconciliation.
                SendTestAlarmMessage();
                // All three collections are recreated every cycle, so nothing carries over from
                // the previous run except static and Ccounter state.
                _dbDisabledAlarms   = ObjectFactory.CreateType<DbDisabledAlarmsExtended>();
                _activeAlarms       = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
                _newAlarms          = ObjectFactory.CreateType<RawAlarmsProcessed>();
                // The order matters. Filtering disabled types first lets
                // RemoveVanishedActiveAlarms treat those types as absent. Retiring vanished alarms
                // before inserting keeps the insert step from touching rows that are about to be
                // disabled.
                RemoveNewDisabledAlarms();
                RemoveVanishedActiveAlarms();
                AddNewAlarmsToActive();
                // Reloads the active set after the inserts and disables, so the count below
                // reflects the stored table rather than the list loaded at the start of the cycle.
                _activeAlarms.Refill();

                // An empty active table turns the alarm LED off; any remaining alarm sets it to
                // red.
                if (_activeAlarms.Count() == 0)
                {
                    ErrorHandler.DebugMessage("Leds Alarm job Inform PowerManager There are No alarms in the system need to shut down the led", "Execute", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 353);
                    ServerCommunicateWithPowerBoard.Instance.LedsControll(MyResources.LedsCommand.enLedOff, MyResources.LedsValue.enLedOnAlarm);
                    
                }
                else
                {
                    ErrorHandler.DebugMessage("Leds Alarm job Inform PowerManager There are alarms in the system set led to red", "Execute", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 360);
                    ServerCommunicateWithPowerBoard.Instance.LedsControll(MyResources.LedsCommand.enLedRed, MyResources.LedsValue.enLedOnAlarm);
                }
            }
            catch (Exception e)
            {
                ErrorHandler.ErrorMessage("Alarm Job one cycle failed." + e.ToString(),"Execute", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 369);
            }
            finally
            {
                ErrorHandler.DebugMessage("Ramkol In Finally will play the message only if new alarm added", "Execute", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 374);
                // The flag on Ccounter requests speech output. It is cleared before playing, and
                // PlayTheVoice sets it again if the shared event is busy, so playback is retried
                // on the next cycle.
                if (Ccounter.Instance.m_bIsNewAlarmAdded)
                {
                    ErrorHandler.DebugMessage("Ramkol In Finally Need to play the message", "Execute", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 377);
                    Ccounter.Instance.m_bIsNewAlarmAdded = false;
                    BuildAndPlayTheMessages();
                }

            }           
        }


        /// <summary>
        /// Reads the active alarms again and groups them through AlarmsMessages into one text per
        /// dictionary key. If there are no alarms, nothing is spoken.
        /// </summary>
        private void BuildAndPlayTheMessages()
        {
            ErrorHandler.DebugMessage("Ramkol In BuildAndPlayTheMessages", "BuildAndPlayTheMessages", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 388);
            //Get all the active system alarms
            DbActiveAlarmsExtended oActiveAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();

            AlarmsMessages oAlarmsMessages = new AlarmsMessages();

            foreach (ActiveAlarmsTable alarm in oActiveAlarms)
            {
                oAlarmsMessages.Add(alarm);           
            }

            if (!oAlarmsMessages.bIsEmpty())
            {
                ErrorHandler.DebugMessage("Ramkol In BuildAndPlayTheMessages Call to function BuildMessagesDividedToControllers", "BuildAndPlayTheMessages", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 404);
                Dictionary<string, string> MessagesDivideByControllers;
                // Each key is turned into a spoken label by GetHouseName, and each value is the
                // text read after that label.
                oAlarmsMessages.BuildMessagesDividedToControllers(out MessagesDivideByControllers);
                PlayTheVoice(MessagesDivideByControllers);
            }
        }



        /// <summary>
        /// Joins every group into one utterance and then waits for the shared event before
        /// speaking. For the keys "0" and "5", the result is "General Error,&lt;text&gt;,Alarm
        /// message from house  5,&lt;text&gt;,No more alarms goodbye."
        /// </summary>
        private void PlayTheVoice(Dictionary<string, string> MessagesDivideByControllers)
        {
            try
            {                
                ErrorHandler.DebugMessage("Ramkol In PlayTheVoice ", "PlayTheVoice", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 417);
                string strMessageToPlay = string.Empty;

                    foreach (KeyValuePair<string, string> oKey in MessagesDivideByControllers)
                    {
                        strMessageToPlay += GetHouseName(oKey.Key);
                        strMessageToPlay += ",";
                        strMessageToPlay += oKey.Value;
                        strMessageToPlay += ",";
                    }

                    // The closing phrase is always added, so a dictionary with no entries still
                    // produces a spoken goodbye.
                    strMessageToPlay += "No more alarms goodbye." ;

                    ErrorHandler.DebugMessage("Ramkol Message to play " + strMessageToPlay, "PlayTheVoice", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 434);
                    
                    ErrorHandler.DebugMessage("Ramkol In AlarmJob wait for event_syckRamkol in order to play the message", "PlayTheVoice", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 435);
                    // Waits at most 3 seconds for the event shared with the modem side. If it is
                    // not signalled in time, the message is not spoken now.
                    if (!Ccounter.Instance.event_syckRamkol.WaitOne(3000))
                    {
                        ErrorHandler.DebugMessage("Ramkol In AlarmJob Event event_syckRamkol is occupied by the modem try to play the message in next round", "PlayTheVoice", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 441);
                        // Re-raises the request so that Execute's finally block tries to play
                        // again on the next cycle.
                        Ccounter.Instance.m_bIsNewAlarmAdded = true;
                        return;
                    }                    
                    ErrorHandler.DebugMessage("Ramkol In AlarmJob After the wait for the Event event_syckRamkol in order to play the message ", "PlayTheVoice", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 446);
                    // Blocks until speech ends or an incoming call cancels it.
                    // reader_SpeakCompleted sets the event again afterwards.
                    PlayMsgByGivenString(strMessageToPlay);
                    ErrorHandler.DebugMessage("Ramkol In AlarmJob After finish to play and after release the event.", "PlayTheVoice", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 456);

            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e, "PlayTheVoice", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 462);
            }
        }

        /// <summary>
        /// Key "0" is spoken as a general error; any other key is read as a house number, for
        /// example "12" becomes "Alarm message from house  12".
        /// </summary>
        private string GetHouseName(string strHouseNumber)
        {
            string strRes = string.Empty;
            if (strHouseNumber == "0")
            {
                strRes = "General Error";
            }
            else
            {                
                strRes = "Alarm message from house  " + strHouseNumber;
                
            }
            return strRes;
        }

        /// <summary>
        /// Play a message by string. 
        /// </summary>
        /// <param name="strMessageToPlay">Message to speak, stopped when an incoming call arrives</param>
        private void PlayMsgByGivenString(string strMessageToPlay)
        {
            try
            {
                // A new synthesizer is made for each message, because reader_SpeakCompleted
                // disposes the previous one.
                m_synth = new SpeechSynthesizer();

                //initial value
                int VoiceSpeachVolume = 100;
                // These defaults are used when the settings table is empty or its values fail to
                // convert.
                int VoiceSpeachSpeed  = -2;

                DbAlarmSettings oToGetTheAlarmSettings = ObjectFactory.CreateType<DbAlarmSettings>();

                if (System.Linq.Enumerable.Count<AlarmSettings>(oToGetTheAlarmSettings) > 0)
                {
                    try
                    {
                        // If this conversion throws, both defaults stay. If only the volume line
                        // throws, the new speed is kept and the default volume remains.
                        VoiceSpeachSpeed = Extensions.GetRealSpeechSpeed(Convert.ToInt32(oToGetTheAlarmSettings.GetDataTable().Rows[0]["VoiceSpeachSpeed"]));
                        // The stored volume is multiplied by 10 to reach the synthesizer's 0 to
                        // 100 range. For example, a setting of 7 gives a volume of 70.
                        VoiceSpeachVolume = Convert.ToInt32(oToGetTheAlarmSettings.GetDataTable().Rows[0]["LineOutVolume"]) * 10; 
                    }
                    catch (Exception e)
                    {
                        ErrorHandler.ProcessException(e, "PlayMsgByGivenString", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 498);
                    }
                }


                m_synth.Rate = VoiceSpeachSpeed;
                m_synth.Volume = VoiceSpeachVolume;
                m_synth.SelectVoiceByHints(VoiceGender.Female);
                m_synth.SpeakCompleted += new EventHandler<SpeakCompletedEventArgs>(reader_SpeakCompleted);
                // Speaking is asynchronous, so the loop below keeps this job thread blocked until
                // reader_SpeakCompleted clears the working flag.
                m_synth.SpeakAsync(strMessageToPlay);
                
                // Other code can read this shared flag to see that speech output is in progress.
                Ccounter.Instance.m_bIsDuringRamkolWorking = true;
                do
                {
                    // Polls every half second for an incoming call.
                    Thread.Sleep(500);
                    if (Ccounter.Instance.GetIsIncomingCallExist())
                    {
                        // An incoming call cancels the speech at once. The short sleep after it
                        // gives the cancellation time to take effect before the method returns.
                        m_synth.SpeakAsyncCancelAll();
                        Thread.Sleep(500);
                        break;
                    }
                }
                while (Ccounter. Instance.m_bIsDuringRamkolWorking);
            }
            catch (Exception e)
            {
                ErrorHandler.DebugMessage("Line modem in Play voice, Failed to play the message " + e.ToString(), "PlayMsgByGivenString", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 537);
            }

        }

        /// <summary>
        /// Handler for the end of asynchronous speech. It hands the shared event back so the modem
        /// or a later playback can take it, resets the incoming call state, ends the polling loop
        /// in PlayMsgByGivenString and disposes this synthesizer.
        /// </summary>
        void reader_SpeakCompleted(object sender, SpeakCompletedEventArgs e)
        {
            ErrorHandler.DebugMessage("In Alarm Job, After play the message now release the event that sync between incoming phone calls", "reader_SpeakCompleted", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 545);
            ErrorHandler.DebugMessage("Ramkol In AlarmJob After  play the message release the Event event_syckRamkol", "reader_SpeakCompleted", "C:\\TFS_NEW\\Communicator2\\Development\\SystemServices\\CommunicatorII\\CommunicatorII\\DorbeVan\\SyncAsyncAndJobs\\AlarmJob.cs", 547);
            // Releases the event taken in PlayTheVoice; without this, later playback attempts
            // would keep timing out.
            Ccounter.Instance.event_syckRamkol.Set(); 
            
            Ccounter.Instance.SetIncomingCallExist(false);
            // Clearing this flag ends the do-while loop in PlayMsgByGivenString.
            Ccounter.Instance.m_bIsDuringRamkolWorking = false;
            m_synth.Dispose();
        }

    }
}
