/*
 * Queues outgoing messages per channel and delivers them through folders or, for email, a web app.
 * The static Send methods build a key such as "sms$number$uniqueKey" and store a QueueMessage
 * under it in the SMS, power or push-notification queue, while emails go into a plain dictionary
 * keyed by address. Each Quartz run of Execute makes every queue first drop entries unanswered for
 * six seconds, then write each remaining message as a file into its inbox folder and stamp the
 * send time. Watchers on the outbox and dumped folders hand arriving reply files to
 * ReceiveReplies, which matches each file back to a key and removes the entry, so an entry is
 * rewritten on each run until it is answered or times out.
 */
using CommunicatorIICommon;
using NuGet;
using Quartz;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using DalraZo.Contract;
using static CommunicatorIICommon.FileExtensions;

namespace CommunicatorII
{
    public class AsyncConectorJob : IJob
    {
        /// <summary>
        /// One pending outgoing message, with the key that makes its file name unique and the time
        /// it was last written out.
        /// </summary>
        public class QueueMessage
        {
            public string Message { get; }

            /// <summary>
            /// Queue code removes any entry whose Counter is 0 or less, so setting it to 0 marks
            /// the entry for removal.
            /// </summary>
            public int Counter { get; set; }

            public string UniqueKey { get; }

            /// <summary>
            /// Stays at DateTime.MaxValue until SendQueue first writes the file, which keeps a new
            /// entry out of the timeout purge.
            /// </summary>
            public DateTime TimeWeSendTheMessage { get; set; }

            private static readonly object KeySync = new object();
            /// <summary>
            /// Last key handed out, shared by all instances and guarded by KeySync.
            /// </summary>
            private static long _LastKey;

            public QueueMessage(string message)
            {
                Message = message;
                Counter = 3;
                // The lock makes the read-and-advance of _LastKey atomic across threads. After
                // midnight the ticks since today restart near zero, so the Max keeps keys rising
                // from _LastKey instead of repeating earlier ones.
                lock (KeySync)
                {
                    // a message made within the same clock tick as the one before still gets a key of its own
                    _LastKey = Math.Max((DateTime.Now - DateTime.Today).Ticks, _LastKey + 1);
                    UniqueKey = _LastKey.ToString();
                }
                TimeWeSendTheMessage = DateTime.MaxValue;
            }
        }
        /// <summary>
        /// Thread-safe map from message key to QueueMessage for one channel's folder group; the
        /// outer class adds entries, and timeouts or replies remove them.
        /// </summary>
        public class QueueOfMessages : ConcurrentDictionary<string, QueueMessage>
        {
            private readonly FolderGroup _folder;

            private readonly string m_Name;

            private readonly DbEvents m_dbEvents;

            /// <summary>
            /// Seconds after its last write before an unanswered entry is dropped; the check only
            /// runs at the start of SendQueue, so the real wait also depends on the job interval.
            /// </summary>
            private readonly int NumberOfSecondsToWaitForReply = 6;

            private DbEvents m_EventsTable = new DbEvents();

            private readonly FileWatcher _watcherOut;
            private readonly FileWatcher _watcherDumped;

            public QueueOfMessages(FolderGroup group, string strName)
            {
                _folder = group;
                // Files in both the outbox and the dumped folder count as replies, and either one
                // ends the entry for its key.
                _watcherOut = new FileWatcher(
                    (o, e) => { ReceiveReplies(e); }, _folder.OutBox);
                _watcherDumped = new FileWatcher(
                    (o, e) => { ReceiveReplies(e); }, _folder.Dumped);
                m_Name = strName;
                m_dbEvents = new DbEvents();
            }

            /// <summary>
            /// Entries last written at least six seconds ago get their inbox file deleted and are
            /// marked, then all marked entries go in one pass. Example: stamped at 10:00:00 and
            /// checked at 10:00:07 gives 7 &gt;= 6, so the entry is dropped; an entry never written
            /// still holds MaxValue, its tick difference is negative, and it stays.
            /// </summary>
            private void DeleteToOldItemsInQAndFiles()
            {
                DateTime nowDateTime = DateTime.Now;
                foreach (KeyValuePair<string, QueueMessage> keyMessage in this)
                {
                    long ticks = nowDateTime.Ticks - keyMessage.Value.TimeWeSendTheMessage.Ticks;
                    var ts = new TimeSpan(ticks);

                    if (ts.TotalSeconds >= NumberOfSecondsToWaitForReply)
                    {
                        // Same file name SendQueue writes, so the pending request file is removed
                        // from the inbox.
                        string fileName = keyMessage.Key + "$CommunicatorII" + _folder.InBox.Ext;
                        ErrorHandler.DebugMessage("Delete the file " + keyMessage.Key + " from inbox because no reply received");
                        this[keyMessage.Key].Counter = 0;
                        Path.Combine(_folder.InBox, fileName).SafeDelete();

                    }
                }

                this.RemoveAll(keyMessage => keyMessage.Value.Counter <= 0);
            }

            /// <summary>
            /// Called by Execute on each run: purges timed-out entries, then writes every remaining
            /// entry to the inbox again and restarts its timer.
            /// </summary>
            public void SendQueue()
            {
                // In the function ReceiveReplies we delete the item from ConcurrentDictionary Queue and delete the file from folder.
                DeleteToOldItemsInQAndFiles();
                
                ErrorHandler.DebugMessage("SendQueue");
                try
                {
                    foreach (KeyValuePair<string, QueueMessage> keyMessage in this)
                    {
                        ErrorHandler.DebugMessage("Message Key: " + keyMessage.Key + " Message: " + keyMessage.Value.Message + " Sent to " + _folder.InBox);
                        string fileName = keyMessage.Key + "$CommunicatorII" + _folder.InBox.Ext;
                        string fullFileName = Path.Combine(_folder.InBox, fileName);
                        m_dbEvents.AddToTable(string.Format("Try to send {0} file name is {1} ", m_Name, fileName));
                        ErrorHandler.DebugMessage("Send Q Full name is " + fullFileName);
                        // An exception from one write ends the loop; the catch below logs it, and
                        // the entries after it are not written on this run.
                        fullFileName.SafeWrite(keyMessage.Value.Message);

                        // We Send the Message Now and from Now we wait a limited time for a Reply to this message
                        keyMessage.Value.TimeWeSendTheMessage = DateTime.Now;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }

                // We don't remove the messages. We delete it after we receive an answer.
            }

            /// <summary>
            /// Turns a reply file name back into a queue key. Example: "sms$555$123$CommunicatorII"
            /// with an extension loses the extension, then the marker, leaving "sms$555$123", which
            /// is then lowercased.
            /// </summary>
            private static string ClearFormat(string name)
            {
                name = Path.ChangeExtension(name, null);
               
                name = name.Replace("$CommunicatorII", string.Empty);

                return name.ToLower();
            }

            /// <summary>
            /// Runs on the watcher's thread whenever a reply file appears; the lock serialises
            /// replies for this queue.
            /// </summary>
            private void ReceiveReplies(FileSystemEventArgs eventArgs)
            {
                lock (this)
                {
                    string allText = string.Empty;
                    try
                    {
                        // The key match ignores case because ClearFormat lowercases the name,
                        // while keys such as "smsText$..." or "PushNotification$..." keep their
                        // capitals.
                        string key = Keys.FirstOrDefault(k => string.Equals(k, ClearFormat(eventArgs.Name), StringComparison.OrdinalIgnoreCase)) ?? string.Empty;
                        if (!ContainsKey(key))
                        {
                            return;
                        }

                        // A name ending in "err" is logged with the message text as a failed send,
                        // but the entry is still removed below like any other reply.
                        if (eventArgs.Name.EndsWith("err"))
                        {
                            allText = "Error sending message ";
                            string messageText = this[key].Message;
                            // Single quotes are stripped from the text before it is logged.
                            messageText = messageText.Replace("'", "");
                            m_EventsTable.AddToTable(allText + eventArgs.Name + " Message content  " + messageText);
                            ErrorHandler.DebugMessage(allText + eventArgs.Name + " Message content  " + messageText);
                        }

                        // Before anything is deleted, the reply name must also contain the entry's
                        // UniqueKey.
                        if (!eventArgs.Name.Contains(this[key].UniqueKey))
                        {
                            return;
                        }

                        // Deletes the reply file and marks the entry, which the finally block then
                        // removes.
                        eventArgs.FullPath.SafeDelete();
                        this[key].Counter = 0;
                    }
                    catch (Exception e)
                    {
                        ErrorHandler.ProcessException(e);
                    }
                    finally
                    {
                        // Runs on every path, including the early returns, so marked entries are
                        // cleared after each reply event.
                        this.RemoveAll(keyMessage => keyMessage.Value.Counter <= 0);
                    }
                }
            }
        }

        /// <summary>
        /// Shared configuration that supplies the channel folders used to build the static queues
        /// below.
        /// </summary>
        private static readonly ConfigContainer Container = ObjectFactory.Container;

        private static QueueOfMessages SmsQueue { get; } = new QueueOfMessages(Container.SmsFolder, "SMS");

        /// <summary>
        /// Keyed by email address, so a second message to the same address before the next run
        /// replaces the first.
        /// </summary>
        private static Dictionary<string, string> EmailQ = new Dictionary<string, string>();

        private static QueueOfMessages PowerQueue { get; } = new QueueOfMessages(Container.PowerFolder, "Power");
        private static QueueOfMessages PushNotificationQueue { get; } = new QueueOfMessages(Container.PushNotificationFolder, "PushNotification");

        /// <summary>
        /// Quartz entry point: each queue runs its timeout purge and send in turn, then the email
        /// batch goes out.
        /// </summary>
        public void Execute(IJobExecutionContext context)
        {
            ErrorHandler.DebugMessage("AsyncConectorJobs Send SmsQueue now");

            SmsQueue.SendQueue();
            PowerQueue.SendQueue();
            PushNotificationQueue.SendQueue();
            SendEmailUsingWebApps();
        }

        /// <summary>
        /// Builds a two-column table of address and content from EmailQ and passes it to the web
        /// app in one call; returns at once when nothing is queued.
        /// </summary>
        private static void SendEmailUsingWebApps()
        {
            try
            {
                if (EmailQ.Count == 0)
                {
                    return;
                }

                ErrorHandler.DebugMessage(">>>>Sending emails using WebApps to " + EmailQ.Count + " users");

                var eventsTable = new DbEvents();

                // create data table to contain all the addresses and emails
                var myTable = new DataTable();
                myTable.Columns.Add("Address");
                myTable.Columns.Add("Content");

                foreach (var pair in EmailQ)
                {
                    DataRow myRow = myTable.NewRow();
                    myRow["Address"] = pair.Key;

                    string show = pair.Value;
                    // Windows line breaks become HTML breaks for the email body.
                    show = show.Replace("\r\n", "<br />");
                    myRow["Content"] = show;

                    eventsTable.AddToTable(string.Format("Try to send email to {0} content is {1}  ", pair.Key, pair.Value));

                    myTable.Rows.Add(myRow);

                }

                // EmailQ is emptied before the hand-off, so each batch is passed once; an
                // exception from the call is only logged.
                EmailQ.Clear();

                ClsConnectToWebApp.SendEmailToWebApp(myTable);
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
        }
        /// <summary>
        /// Power commands are keyed "power$" plus the unique key, and Execute writes them on its
        /// next run.
        /// </summary>
        public static void SendPowerCommand(string content)
        {
            var msg = new QueueMessage(content);
            string path = "power$" + msg.UniqueKey;
            PowerQueue[path] = msg;
        }

        public static void SendSms(string content, string smsNumber)
        {
            var eventsTable = new DbEvents();
            var message = new QueueMessage(content);
            string str = string.Empty;
            // The key prefix sets the file name the SMS side sees: "smsText$" for installation
            // country 26, "sms$" otherwise.
            if (cLastDataSentToPowerBoard.Instance.GetCountryOfInstallation() == 26) // if country == 26 send sms text 
            {
                str = "smsText$" + smsNumber + "$" + message.UniqueKey;
            }
            else
            {
                str = "sms$" + smsNumber + "$" + message.UniqueKey;
            }
            ErrorHandler.DebugMessage("Insert message to SmsQueue " + str);
            eventsTable.AddToTable(string.Format("Try to send sms to {0} content is {1}  ", smsNumber, content));

            SmsQueue[str] = message;
        }
        /// <summary>
        /// A call request goes into the SMS queue under the "Callsms$" prefix, so it shares that
        /// folder, timeout and reply handling.
        /// </summary>
        public static void CallUsingGSMModem(string content, string smsNumber)
        {
            var message = new QueueMessage(content);
            string sendString = "Callsms$" + smsNumber + "$" + message.UniqueKey;
            ErrorHandler.DebugMessage("Insert message call to user, to SmsQueue " + sendString);
            SmsQueue[sendString] = message;
        }

        public static void SendPushNotification(string content, string UserEmail)
        {
            var eventsTable = new DbEvents();
            var message = new QueueMessage(content);
            string str = "PushNotification$" + UserEmail + "$" + message.UniqueKey;
            ErrorHandler.DebugMessage("Insert message to PushNotificationQueue " + str);
            eventsTable.AddToTable(string.Format("Try to send pushNotification to {0} content is {1}  ", UserEmail, content));

            PushNotificationQueue[str] = message;
        }

        /// <summary>
        /// Only stores the content; the send happens in SendEmailUsingWebApps on the next run.
        /// </summary>
        public static void SendEmail(string content, string email)
        {
            try
            {
                ErrorHandler.DebugMessage("Insert message to Email " + email);
                EmailQ[email] = content;
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
        }
        /// <summary>
        /// Sends one message to each operator over every channel they enabled, with the operator's
        /// name on its own line first. Example: name "Operator 1" and text "Alarm" give "Operator
        /// 1\r\nAlarm". Email needs SendToEmailMsg &gt; 0 and an address, SMS needs SendToTextMsg
        /// &gt; 0 and a number, and push needs Push_Notification and an email.
        /// </summary>
        public static void SendAddedMessages(IEnumerable<OperatorsTable> dbOperators, string messageString)
        {
            if (string.IsNullOrWhiteSpace(messageString))
            {
                return;
            }

            foreach (OperatorsTable oper in dbOperators)
            {
                string operatorMessage =
                    messageString.Insert(0, string.Format("{0}\r\n", oper.Name));

                if (oper.SendToEmailMsg > 0 && !string.IsNullOrEmpty(oper.Email))
                {
                    SendEmail(operatorMessage, oper.Email);
                }

                if (oper.SendToTextMsg > 0)
                {
                    ErrorHandler.DebugMessage("In function SendAddedMessages ");
                    if (!string.IsNullOrEmpty(oper.SMSNumber))
                    {
                        ErrorHandler.DebugMessage("In function SendAddedMessages for  " + oper.SMSNumber);
                        SendSms(operatorMessage, oper.SMSNumber);
                    }
                }
                 if (oper.Push_Notification)
                {
                    ErrorHandler.DebugMessage("In function SendAddedMessages to push notification ");
                    if (!string.IsNullOrEmpty(oper.Email))
                    {
                        ErrorHandler.DebugMessage("In function SendAddedMessages for  " + oper.Email);
                        SendPushNotification(operatorMessage, oper.Email);
                    }
                }
            }
        }

        /// <summary>
        /// Works like SendAddedMessages for a single operator but adds no name prefix. Email also
        /// requires bIsSendEmail, and CallBeforeTextMsg &gt; 0 with a number queues a call entry
        /// alongside the SMS.
        /// </summary>
        public static void SendTranslatedMessage(OperatorsTable oper, string messageString, bool bIsSendEmail)
        {
            if (string.IsNullOrWhiteSpace(messageString))
            {
                return;
            }

            if (oper.SendToEmailMsg > 0 & bIsSendEmail && !string.IsNullOrEmpty(oper.Email))
            {
                SendEmail(messageString, oper.Email);
            }

            if (oper.SendToTextMsg > 0)
            {
                ErrorHandler.DebugMessage("Sending Text message");
                if (!string.IsNullOrEmpty(oper.SMSNumber))
                {
                    SendSms(messageString, oper.SMSNumber);
                }
            }

            if (oper.CallBeforeTextMsg > 0)
            {
                ErrorHandler.DebugMessage("Sending Text message Doing call before text");
                if (!string.IsNullOrEmpty(oper.SMSNumber))
                {
                    CallUsingGSMModem(messageString, oper.SMSNumber);
                }
            }

            if (oper.Push_Notification)
            {
                if (!string.IsNullOrEmpty(oper.Email))
                {
                    SendPushNotification(messageString, oper.Email);
                }
            }
        }
    }
}
