/*
 * Runs an endless loop that sends the current active alarms to each operator in turn. Before the
 * first recipient it waits a call-out delay, or a repeat interval while the alarms stay unchanged;
 * before each later recipient it waits a delay between users. Each pass re-reads operators, alarms
 * and delay settings. It skips operators who are inactive, have no channel, or whose weekday and
 * hour window will not cover the moment the wait ends. A history of the alarms sent to the first
 * recipient decides whether an alarm is new, and per-position timestamps limit emails to one each
 * six hours unless the alarms change. When alarms clear, the operators notified so far get a
 * translated all-clear.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using CommunicatorIICommon;
namespace CommunicatorII
{
    public static class AlarmsSendToOperators
    {

       /// <summary>
       /// Picks the setting ReCalculateFutureTimeIfDBChanged reads and its unit: CallOut and
       /// DellayBetweenUsers shift the time by seconds, MessageRepeat by minutes.
       /// </summary>
       private enum AlarmSettingsDelayType
        {
            CallOut = 0,
            MessageRepeat,
            DellayBetweenUsers
        }

      
        /// <summary>
        /// Tells whether the operator's weekday flags and FromTime–ToTime window cover FutureTime.
        /// Both times parse onto today's date. If FutureTime falls on another weekday, both move
        /// one day forward, so FutureTime is taken to be at most one day ahead. Parsing sits before
        /// the try, so a malformed time throws to the caller.
        /// </summary>
        private static bool IsOperatorWillBeValidInFuture(OperatorsTable oper, DateTime FutureTime)
        {
            string operFromTimeStr = oper.FromTime;
            string operToTimeStr = oper.ToTime;

            DateTime operFromTime = DateTime.Parse(operFromTimeStr);
            // DateTime.Parse does not accept 24 as an hour, so the end of the day is written as
            // 23:59:59.
            if (operToTimeStr == "24:00") operToTimeStr = "23:59:59";
            DateTime operToTime = DateTime.Parse(operToTimeStr);

            int CurrentDayOfWeek = (int)DateTime.Now.DayOfWeek;

            int FutureDayOfWeek = (int)FutureTime.DayOfWeek;

            // DayOfWeek counts Sunday as 0, so Day1 is Sunday and Day7 is Saturday.
            bool[] bolOperatorDays = { oper.Day1, 
                                        oper.Day2, 
                                        oper.Day3, 
                                        oper.Day4, 
                                        oper.Day5, 
                                        oper.Day6, 
                                        oper.Day7 };


            if (!bolOperatorDays[FutureDayOfWeek])  //the operator will not be valid in the future day
            {
                return false; //************ For the group mail************************//
            }

            bool bolFlag = false;

            if (CurrentDayOfWeek != FutureDayOfWeek)
            {
                bolFlag = true;
            }

            try
            {
                if (bolFlag)
                {
                    operFromTime = operFromTime.AddDays(1);
                    operToTime = operToTime.AddDays(1);

                }

                // From at or after To means the window crosses midnight. Example: a 22:00–06:00
                // window checked at 03:00 today gives 03:00 <= 06:00, so From becomes yesterday
                // 22:00 and the time is inside. Checked at 23:00, To becomes tomorrow 06:00 and
                // the time is again inside.
                if (operFromTime >= operToTime)
                {
                    if (FutureTime <= operToTime)
                    {
                        operFromTime = operFromTime.AddDays(-1); //the from day is the previous day
                    }
                    else
                    {
                        operToTime = operToTime.AddDays(1); //the to day is the next day
                    }
                }

                if (FutureTime >= operFromTime && FutureTime <= operToTime)
                {
                    ErrorHandler.DebugMessage("---Sheduler-- TRUE FromTime: " + operFromTime.ToString() + " ToTime: " + operToTime.ToString() + " Feature Time: " + FutureTime.ToString());

                    return true;
                }
                else
                {
                    ErrorHandler.DebugMessage("---Sheduler-- FALSE FromTime: " + operFromTime.ToString() + " ToTime: " + operToTime.ToString() + " Feature Time: " + FutureTime.ToString());
                    return false;
                }

            }
            catch (Exception e)
            {
                ErrorHandler.DebugMessage("---Sheduler-- FALSE Exception: " + e.Message);
                ErrorHandler.ProcessException(e);
                return false;
            }


        }

       /// <summary>
       /// Re-reads the delay settings and moves NewFutureTime by the change since OldVallue. It
       /// then stores the new value in OldVallue, so the next call measures only later edits.
       /// Example: repeat was 5 minutes and is now 8, so the deadline moves 3 minutes later. If
       /// reading fails, both refs stay unchanged.
       /// </summary>
       private static void ReCalculateFutureTimeIfDBChanged(ref int OldVallue, AlarmSettingsDelayType eDeleyType, ref DateTime NewFutureTime)
        {
            int nDelayUser = 0;
            int nMessageRepeat = 0;
            int nCallout = 0;
            int nNewValue = 0;
            try
            {
                var Settings = ObjectFactory.CreateType<DbAlarmSettings>();
                if (Settings != null)
                {
                    // With several settings rows, the last one wins.
                    foreach (AlarmSettings a in Settings)
                    {
                        nDelayUser = a.DelayUser;
                        nMessageRepeat = a.MessageRepeat;
                        nCallout = a.Callout;
                    }
                }
                else
                {
                    // Fallbacks are 30 s between users, a 5 min repeat and a 30 s call-out. The
                    // checks below also apply them to any value of zero or less.
                    nDelayUser = 30;
                    nMessageRepeat = 5;
                    nCallout = 30;
                }

                if (nDelayUser <= 0)
                {
                    nDelayUser = 30;
                }

                if (nMessageRepeat <= 0)
                {
                    nMessageRepeat = 5;
                }

                if (nCallout <= 0)
                {
                    nCallout = 30;
                }
            }

            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
                return;
            }

            switch (eDeleyType)
            {
                case AlarmSettingsDelayType.CallOut:
                    nNewValue = nCallout;
                    NewFutureTime = NewFutureTime.AddSeconds((nNewValue - OldVallue));
                    break;

                case AlarmSettingsDelayType.MessageRepeat:
                    nNewValue = nMessageRepeat;
                    NewFutureTime = NewFutureTime.AddMinutes((nNewValue - OldVallue));
                    break;

                case AlarmSettingsDelayType.DellayBetweenUsers:
                    nNewValue = nDelayUser;
                    NewFutureTime = NewFutureTime.AddSeconds((nNewValue - OldVallue));
                    break;

                default:
                    nNewValue = OldVallue;
                    break;
            }

            OldVallue = nNewValue;

        }

        /// <summary>
        /// Shared alarm snapshot. It is re-queried before each check and before each message is
        /// built, so every step sees the live table.
        /// </summary>
        static DbActiveAlarmsExtended _activeAlarms;

        /// <summary>
        /// If there are no valid alarms in the system send to all operators the message 
        /// </summary>
        /// <param name="ListOfOperatorsToInform"></param>
        private static void SendNoValidAlarmsInTheSystem(List<OperatorsTable> ListOfOperatorsToInform)
        {
            // Builds the all-clear from header keys such as "Header_Sender", which
            // TranslateMessageByLanguageText replaces for each operator; the farm name and the
            // current time go in untranslated.
            DBFarmName objDBfarmName = ObjectFactory.CreateType<DBFarmName>();

            var sbMessageToSend = new System.Text.StringBuilder();
            sbMessageToSend.Append("Header_Sender");
            sbMessageToSend.Append(':');
            sbMessageToSend.Append(objDBfarmName.FarmName);
            sbMessageToSend.Append(Environment.NewLine);
            sbMessageToSend.Append("Header_Date");
            sbMessageToSend.Append(':');
            sbMessageToSend.Append(DateTime.Now.ToString());
            sbMessageToSend.Append(Environment.NewLine);
            sbMessageToSend.Append("Header_ValidAlarms");
            string strMessageToSend = sbMessageToSend.ToString();


            foreach (OperatorsTable oper in ListOfOperatorsToInform)
            {
                //The message is written in english(default) , translate it to language of the operator
                string strTranslatedMessage = strMessageToSend;
                // The column comes from the operator's language. A failed translation is only
                // logged, and the message still goes out.
                int nColPosition = ClassHeaderTranslations.GetColPositionByOperatorLanguage(oper.Language);
                if (!ClassHeaderTranslations.TranslateMessageByLanguageText(ref strTranslatedMessage, nColPosition))
                {
                    ErrorHandler.ErrorMessage("Error translate message No valid alarms for operator " + oper.Name);
                }
                ErrorHandler.DebugMessage("&&&&&&&&& Send translated message to " + oper.Name + "  " + strTranslatedMessage); 
                AsyncConectorJob.SendTranslatedMessage(oper, strTranslatedMessage, false);
                ErrorHandler.DebugMessage("&&&&&& After sending the messages No more alarms in the system");

            }

            // Clearing the caller's list means the all-clear goes out once; operators are added
            // back only when they receive a later alarm message.
            ListOfOperatorsToInform.Clear(); //The list was a string not a refernce to cal function again without valid list  

        }

        /// <summary>
        /// Loops forever between Thread.Sleep calls, so the calling thread stays blocked here for
        /// its lifetime.
        /// </summary>
        public static void SendActiveAlarmsToOperator()
        {
            int nDelayUser = 0;
            int nMessageRepeat = 0;
            int nCallout = 0;
            // Operators who received at least one alarm message, kept once each by ID; they are
            // the recipients of the all-clear.
            List<OperatorsTable> MessageSentTo = new List<OperatorsTable>();

            // Holds, as strings, the last email time for each recipient position within a pass
            // (index nSentMessages), not for each operator. An empty slot means an email is due.
            // It starts with 20 slots and grows when a pass reaches more recipients.
            string[] arrAlarmTimeEmailSent = new string[20];

            // Holds the alarms sent to the first recipient; comparing it with the live table tells
            // whether a new alarm arrived.
            AlarmHistoryManager objalarmHistoryManager = new AlarmHistoryManager();

            while (true)
            {
                var operatorsCollection = ObjectFactory.CreateType<DbOperators>();
                // Counts the operators who got a message in this pass. A value of 0 marks the next
                // operator as the first recipient, who gets the call-out or repeat wait instead of
                // the delay between users.
                int nSentMessages = 0;

                try
                {
                    // With an empty operator table, it sleeps before re-querying so the loop does
                    // not spin.
                    if (operatorsCollection.Count() == 0)
                    {
                        // No operators in the system, wait 2 seconds
                        Thread.Sleep(2000);
                    }

                    foreach (OperatorsTable OperatorEntry in operatorsCollection)
                    {

                        _activeAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();

                        //for every operators , check if there are any alarms, if not NO NEED TO SEND ANYTHING , WAIT 2 SECONDS AND TRY AGAIN
                        if (_activeAlarms.Count() == 0)
                        {
                            ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator There are no avctive Alarms");

                            // With no alarms, the history and email timestamps are reset, so the
                            // next alarm counts as new and is emailed at once.
                            objalarmHistoryManager.DeleteAllAlarms();

                            Array.Clear(arrAlarmTimeEmailSent, 0, arrAlarmTimeEmailSent.Length); //No alarms , clear the array , email will be sent in the next time
                            // After the pause, the all-clear is sent only when more than one
                            // operator is listed in MessageSentTo.
                            Thread.Sleep(2000);

                            //excutre this function only when there are more then 1 operator in the list
                            if (MessageSentTo.Count() > 1)
                            {
                                //If there are no alarms in the system sent message all ok only once, and than wait 2 seconds 
                                SendNoValidAlarmsInTheSystem(MessageSentTo);  //if there is any operator in the MessageSentTo
                            }
                            // Leaves the operator loop, so the outer loop re-reads the operators
                            // and the next pass starts again from a first recipient.
                            break;
                        }

                        // If there are no email and no SMS and no Push notification to this operator, do nothing!
                        if (OperatorEntry.SendToEmailMsg <= 0 && OperatorEntry.SendToTextMsg <= 0 && !(OperatorEntry.Push_Notification))
                        {
                            // An operator with no email, no text and no push is skipped after a
                            // one-second pause and does not count toward nSentMessages.
                            ErrorHandler.DebugMessage("Operator " + OperatorEntry.Name + " Nothing is mark no sms no email and no push movw to next operator");
                            Thread.Sleep(1000);
                            continue;
                        }


                        // Settings are re-read for each operator, so edits take effect within a
                        // pass. A null collection falls back to 30 s, 5 min and 30 s.
                        var dbSettings = ObjectFactory.CreateType<DbAlarmSettings>();
                        if (dbSettings != null)
                        {
                            foreach (AlarmSettings a in dbSettings)
                            {
                                nDelayUser = a.DelayUser;
                                nMessageRepeat = a.MessageRepeat;
                                nCallout = a.Callout;
                            }
                        }
                        else
                        {
                            nDelayUser = 30;
                            nMessageRepeat = 5;
                            nCallout = 30;
                        }



                        // First recipient of the pass: which wait applies depends on whether the
                        // alarms changed since the last first-recipient message.
                        if (nSentMessages == 0) //RUN ONLY FOR FIRST OPERATOR ON THE LIST 
                        {
                            if (OperatorEntry.IsActive == 0)  //operator is not active then don't send the message go to the next operator
                            {
                                ErrorHandler.DebugMessage("USER " + OperatorEntry.Name + " Is not active");
                                continue;
                            }

                            // The call-out is added in seconds, so this fallback is 1 second.
                            if (nCallout <= 0)
                            {
                                ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator Set call out to default value 1 minute");

                                nCallout = 1;
                            }

                            // On new alarms, the email timestamps are cleared so every recipient
                            // gets an email again, then the call-out is waited before sending. If
                            // the operator will be off hours when the wait ends, the next operator
                            // becomes the first recipient instead.
                            if ((objalarmHistoryManager.IsEmpty()) || objalarmHistoryManager.IsNewAlarmAdded(_activeAlarms)) //if there was new alarm 
                            {


                                ErrorHandler.DebugMessage("New alarm received send email to all operators");

                                Array.Clear(arrAlarmTimeEmailSent, 0, arrAlarmTimeEmailSent.Length); //NEW ALARM CLEAR THE ARRAYT TO SEND AGAIN!

                                DateTime FutureTime = DateTime.Now.AddSeconds(nCallout);

                                if (!IsOperatorWillBeValidInFuture(OperatorEntry, FutureTime))
                                    continue;

                                ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator wait the Call Out Delay");
                                // Wait for call out
                                do
                                {
                                    // Polls every 2 s, so the real wait can run up to 2 s past
                                    // FutureTime.
                                    Thread.Sleep(2000);
                                }
                                while (FutureTime >= DateTime.Now);
                            }

                            else
                            {
                                //There were no new alarm

                                if (nMessageRepeat <= 0)
                                {
                                    ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator Set MessageRepeat to default value 1 minute");

                                    nMessageRepeat = 1;
                                }
                                // Taken before the repeat wait. If that wait ends early on a new
                                // alarm, sending still waits until a full call-out has passed
                                // since this point. Example: with a 30 s call-out and a new alarm
                                // seen after 9 s, it waits about 21 s more.
                                DateTime FutureTimeWithCallOut = DateTime.Now.AddSeconds(nCallout);

                                // The repeat interval counts in minutes; when it ends, unchanged
                                // alarms are sent again to the first recipient.
                                DateTime FutureTime = DateTime.Now.AddMinutes(nMessageRepeat);

                             if (!IsOperatorWillBeValidInFuture(OperatorEntry, FutureTime)) //If FutureTime is invalid go to the next operator
                                    continue;
                                //wait as message repeat property say . 
                                do
                                {
                                    // Same alarms, send them again after x minutes repeat
                                    Thread.Sleep(3000);
                                    ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator Wait the message repeat");
                                    // Picks up a repeat setting changed during the wait and moves
                                    // FutureTime by the difference.
                                    ReCalculateFutureTimeIfDBChanged(ref nMessageRepeat, AlarmSettingsDelayType.MessageRepeat, ref FutureTime);

                                    // Re-queried on each 3 s poll, so the loop condition notices
                                    // alarms clearing or a new alarm arriving within about one
                                    // poll.
                                    _activeAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
                                    // Exit loop if new alarms received
                                } while (_activeAlarms.Count() > 0 && FutureTime >= DateTime.Now && !objalarmHistoryManager.IsNewAlarmAdded(_activeAlarms));

                                if (_activeAlarms.Count() == 0)
                                {
                                    ErrorHandler.DebugMessage("After Wait the message repeat _activeAlarms is 0");
                                }
                                // When the history manager reports an added alarm, the email
                                // timestamps are cleared so emails go out again.
                                if (objalarmHistoryManager.GetValueAlarmAdded())//new alarm was received, send email again 
                                {
                                    Array.Clear(arrAlarmTimeEmailSent, 0, arrAlarmTimeEmailSent.Length);
                                }

                                // The rest of the call-out is waited only while alarms are still
                                // active.
                                if ((FutureTimeWithCallOut >= DateTime.Now) && (_activeAlarms.Count() > 0))
                                {

                                    do
                                    {
                                        Thread.Sleep(2000);

                                    }
                                    while (FutureTimeWithCallOut >= DateTime.Now);
                                }
                               
                                //If there are alarms ,wait for call out time and than send

                                ErrorHandler.DebugMessage("Sending Alarm msg to first operator");

                            }
                        }

                        else //it's not the first operator
                        {
                            // An inactive operator is skipped without being counted, so the next
                            // active operator keeps the same position.
                            if (OperatorEntry.IsActive == 0)  //operator is not active then don't send the message go to the next operator
                            {
                                ErrorHandler.DebugMessage("USER " + OperatorEntry.Name + " Is not active");

                                continue;

                            }

                            //checking if there are any additional operators to send the alarm when we are in the middle of the loop
                            //check the number of operators already from the database and than compare it to the number that already processed
                            else
                            {
                                // A later recipient waits the delay between users in seconds, with
                                // a 1 s fallback. An operator who will be off hours is skipped
                                // without any wait.
                                if (operatorsCollection.Count() > nSentMessages)
                                {
                                    //There are more then one operator
                                    //Send to the next operator after the delay between users
                                    ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator wait the delay between users");
                                    if (nDelayUser <= 0)
                                    {
                                        nDelayUser = 1;
                                    }
                                    DateTime FutureTime = DateTime.Now.AddSeconds(nDelayUser);

                                    if (!IsOperatorWillBeValidInFuture(OperatorEntry, FutureTime)) //If FutureTime is invalid go to the next operator
                                        continue;

                                    do
                                    {
                                        Thread.Sleep(2000);
                                        // Stops the wait early when the alarm snapshot reports
                                        // none; the message below is still built from a fresh
                                        // query.
                                        if (_activeAlarms.Count() == 0)
                                        {
                                            ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator While waiting in Delay between users Recognize that number of alarms is 0 go to first operator");

                                            break;
                                        }
                                    }
                                    while (FutureTime >= DateTime.Now);
                                }

                            }
                        }

                        ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator Building the message");
                        var messages = new AlarmsMessages();

                        // Only the first recipient rebuilds the history, so later recipients do
                        // not change what IsNewAlarmAdded compares against.
                        if (nSentMessages == 0)  // check if this is the first operator - don't delete saved history for the next operators
                        {
                            ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator Delete alarm history");

                            objalarmHistoryManager.DeleteAllAlarms();
                        }

                        // A fresh query, so the message reflects the alarms at send time, not when
                        // the wait began.
                        _activeAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();

                        foreach (ActiveAlarmsTable alarm in _activeAlarms)
                        {
                            ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator Builed the alarm history");

                            if (nSentMessages == 0)
                            {
                                objalarmHistoryManager.AddAlarmToOperator(alarm);
                            }

                            // Test alarm, ignore it
                            if (alarm.TypeId > 999)
                            {
                                // An alarm with TypeId above 999 is treated as a test alarm: it is
                                // recorded in the history but left out of the message.
                                continue;
                            }

                            messages.Add(alarm);
                        }


                        // Generator alarms are added in the operator's language column, so a
                        // message can have content even with no table alarms.
                        if (GeneratorAlarms.Instance().IsGeneratorAlarmExist())
                        {
                            int nColPosition = ClassHeaderTranslations.GetColPositionByOperatorLanguage(OperatorEntry.Language);
                            ErrorHandler.DebugMessage("nColPosition is " + nColPosition);
                            messages.AddGeneratorAlarm(GeneratorAlarms.Instance().GetAlarmsOfGenerator(nColPosition));
                        }

                        ErrorHandler.DebugMessage("In SendActiveAlarmsToOperator send Alarm to operator: " + OperatorEntry.Name);

                        //At least 1 alarm was added so send the message
                        if (!messages.bIsEmpty())
                        {
                            ErrorHandler.DebugMessage("messages.TranslateAndSendMessages " + OperatorEntry.Name);
                            bool bMailWillBeSent = false;

                            // Email is throttled by recipient position: it is sent when the slot
                            // is empty, older than six hours, or unparsable, and the slot then
                            // gets the current time.
                            if (OperatorEntry.SendToEmailMsg > 0)
                            {
                                if (nSentMessages >= arrAlarmTimeEmailSent.Length)
                                {
                                    // Grows the array one slot at a time, so index nSentMessages
                                    // is always in range.
                                    Array.Resize(ref arrAlarmTimeEmailSent, nSentMessages + 1);
                                }
                                bMailWillBeSent = bCheckIfNeedToSendEmail(arrAlarmTimeEmailSent[nSentMessages]);
                                if (bMailWillBeSent)
                                {
                                    ErrorHandler.DebugMessage("Send mail to operator " + OperatorEntry.Name);

                                    arrAlarmTimeEmailSent[nSentMessages] = DateTime.Now.ToString();
                                }
                            }

                            // Counted only when a message is sent, so skipped operators do not
                            // advance the position used for email timestamps.
                            nSentMessages++;

                            // bMailWillBeSent tells the sender whether email is part of this send.
                            messages.TranslateAndSendMessages(OperatorEntry, bMailWillBeSent);

                            try
                            {
                                //we should marke every operator only once that he received the message already 
                                if (!(MessageSentTo.Any(item => item.ID == OperatorEntry.ID)))
                                {
                                    // Kept by ID, so an operator is listed once however many
                                    // passes reach them.
                                    MessageSentTo.Add(OperatorEntry);
                                }
                           
                            }
                            catch (Exception e)
                            {
                                ErrorHandler.ProcessException(e);
                            }

                        }



                    }
                }
                catch (NullReferenceException)
                {
                    // A null reference during a pass is logged as rare, and the while loop starts
                    // a new pass.
                    ErrorHandler.DebugRareMessage("Got Null exception when try to get DB enumerator");
                }
                catch (Exception e)
                {

                    ErrorHandler.ProcessException(e);
                }
            }
        }

        /// <summary>
        /// Returns true when no email time is stored, when six hours have passed since it, or when
        /// it cannot be parsed. Example: with 08:00 stored, 13:59 gives false and 14:00 gives true.
        /// </summary>
        private static bool bCheckIfNeedToSendEmail(string TimeOperatorReceivedEmail)
        {

            //there is time when mail received nullreference
            if (string.IsNullOrEmpty(TimeOperatorReceivedEmail)) //If this is a new alarm need to send mail
            {
                return true;
            }
            try
            {
                DateTime dt = DateTime.Parse(TimeOperatorReceivedEmail);
                DateTime FutureTime = dt.AddHours(6);
                if (DateTime.Now >= FutureTime)
                {
                    return true;

                }
                else
                {
                    ErrorHandler.DebugMessage("No need to send email sendind every 6 hours or if Alarm list changed");
                    return false;
                }
            }
            catch (Exception e)
            {
                ErrorHandler.DebugMessage("Got exception when try eo evaluate if user needs to receive emai");
                ErrorHandler.ProcessException(e);
                return true;
            }

        }
    }
}
