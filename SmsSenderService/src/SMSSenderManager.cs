/*
 * Connects a phone modem to an SMS-sending pipeline and reports modem state to an alarm server.
 * The constructor subscribes to the static PhoneClient events and then restarts the client. The
 * first ready event builds the message queue, serial watcher, file watcher, event table and
 * watchdog. Later ready events only rebind the existing queue and serial watcher to the new
 * client. USB loss, weak signal and readiness all flip the static ready flag on
 * MyFileSystemWatcher, which gates sending from the Inbox folder.
 */
using System;
using System.Collections.Generic;
using SMSEmailSenderCommon;
using SMSSender;
using CommunicatorIICommon;
using System.Linq;
using FJR.Sms;
using log4net;
using log4net.Config;
using log4net.Core;

namespace SmsSenderService
{
    /// <summary> 
    /// Init PhoneClient, and monitor serial port to handle disconnection from modem.
    /// Send events to the CommunicatorII in order to notify modem is disconnected.
    /// </summary>
    public class SMSSenderManager
    {
        /// <summary>
        /// The Watcher over serial port.
        /// </summary>
        MySerialWatcher m_SerialWatcher { get; set; }

        /// <summary>
        /// The Watcher over the file for new data that needs to be sent.
        /// </summary>
        MyFileSystemWatcher m_FileWatcher { get; set; }

        /// <summary>
        /// Static, so it is shared by every instance; it serializes failed-send logging with the
        /// disconnect handling.
        /// </summary>
        static object _lockObject = new object();

        /// <summary>
        /// Queue of the messages to send; raises the Sent and Failed events.
        /// </summary>
        MessageQueue m_ReceivedQueue;
        /// <summary>
        /// Stays null until the first ModemIsReady call creates it, which is why the success and
        /// disconnect handlers test it before writing.
        /// </summary>
        DbEvents _dbEvents;
        ILog _logger;

        /// <summary>
        /// Created once, on the first ready event, and only kept in this field.
        /// </summary>
        WatchDogManager m_watchDogManager;

        /// <summary>
        /// Usage: 
        /// Start a service that continuously monitors the Inbox folder
        /// and sends new messages. PhoneClient singleton, used by almost all
        /// service instances.
        /// </summary>
        public SMSSenderManager()
        {
            // Logging is set up first so that the logger fetched below uses the configuration
            // XmlConfigurator loads from the application config.
            Log4NetHelper.LogLevel = Level.All;
            
            XmlConfigurator.Configure();
            _logger = LogManager.GetLogger(typeof(SMSSenderManager));
            
            //Handler when we try to start up if the modem starter for the first time.
            PhoneClient.EventModemReady += () => ModemIsReady();
            PhoneClient.EventModemQualitySignal += this.OnModemQualityUpdate;
            PhoneClient.EventModemParameters += this.OnModemParameters;
            PhoneClient.EventUSBDisconnected += ()=>this.OnEventUSBDisconnected();

            _logger.Info("Starting service SMS sender Try to connect the modem");
            // Reports the modem as off until the ready event later reports it as on.
            NotifyAlarmServer.Instance.CreateMsgModemOff();
            // Runs last, so every handler above is already attached before the client restarts.
            PhoneClient.RestartPhoneClient();
        }

        /// <summary>
        /// The modem is now ready, but maybe we have already created other instances.
        /// </summary>
        void ModemIsReady()
        {
            NotifyAlarmServer.Instance.CreateMsgModemOn();
            _logger.Info("Send message to CommunicatorII Modem is ready");
            // Both fields are assigned together in the first branch, so null here means this is
            // the first readiness and non-null means a reconnection.
            if ((m_ReceivedQueue == null) && (m_SerialWatcher == null))
            {
                _logger.Info("Received reply modem is ready Start all other instances");
                _dbEvents = new DbEvents();
                _dbEvents.AddToTable("SMS Manager Started properly      ");

                // Bound to the current singleton client; reconnection swaps the client instead of
                // rebuilding the queue, so these Sent and Failed subscriptions stay attached.
                m_ReceivedQueue = new MessageQueue(PhoneClient._singletonClient);
                m_ReceivedQueue.Sent += (message, MessageContent) => ParseSuccessMessageAndAddToDbEvents(message, MessageContent);
                m_ReceivedQueue.Failed += (message, MessageContent) => Failed(message, MessageContent);


                m_SerialWatcher = new MySerialWatcher(PhoneClient._singletonClient);
                m_FileWatcher = new MyFileSystemWatcher(m_ReceivedQueue);
                _logger.Info("Start listen on Inbox folder");
                // Opens the static gate that lets the file watcher pass Inbox files to the queue.
                MyFileSystemWatcher.SetIsModemReady(true);
                m_watchDogManager = new WatchDogManager();
            }
            else
            {
                _logger.Info("Modem has reconnected after failure ");
                m_ReceivedQueue.ChangeClient(PhoneClient._singletonClient);
                m_SerialWatcher.ChangeClient(PhoneClient._singletonClient);
                MyFileSystemWatcher.SetIsModemReady(true);
            }
        }

        void Failed(string message, string MessageContent)
        {
            lock (_lockObject)
            {
                _logger.Info("Received Failed event when sending update db");
                // Split on '$' with empty parts dropped, so "a$b" and "$a$$b$" both give
                // ["a","b"], with the first part before "To" and the second after it. Input with
                // fewer than two parts throws when test[1] is read.
                String[] test = message.Split(new[] { '$' }, StringSplitOptions.RemoveEmptyEntries);
                // The content is stored as text, so single quotes become double quotes and each
                // line break gets a leading space.
                MessageContent = MessageContent.Replace("'", "\"");
                MessageContent = MessageContent.Replace("\r\n", " \r\n");
                string commandToSqlLite = "Failed to Send SMS to  " + message + " " + test[0] + " To " + test[1] + " Content: ";
                commandToSqlLite += MessageContent;
                _dbEvents.AddToTable(commandToSqlLite);
            }
        }
        void ParseSuccessMessageAndAddToDbEvents(string message, string MessageContent)
        {
            // A successful send also confirms to the alarm server that the modem is on.
            NotifyAlarmServer.Instance.CreateMsgModemOn();
            String[] valuesInMessage = message.Split(new[] { '$' }, StringSplitOptions.RemoveEmptyEntries);
            MessageContent = MessageContent.Replace("'", "\"");
            MessageContent = MessageContent.Replace("\r\n", " \r\n");
            string commandToSqlLite = "Success sending : " + message + " " + valuesInMessage[0] + " To " + valuesInMessage[1] + " Content: ";

            commandToSqlLite += MessageContent;
            if (_dbEvents != null)
            {
                _dbEvents.AddToTable(commandToSqlLite);
            }
        }

        void OnEventUSBDisconnected()
        {
            lock (_lockObject)
            {
                try
                {
                    NotifyAlarmServer.Instance.CreateMsgModemOff();
                    _logger.Info("Received event USB has been disconnected");

                    if (_dbEvents != null)
                    {
                        _dbEvents.AddToTable("Modem has been disconnected");
                        _logger.Info("After Add to table");
                    }

                    // Sending is paused before the client restarts; the finally block clears the
                    // flag again even if logging or the restart threw, so only the next ready
                    // event can resume sending.
                    MyFileSystemWatcher.SetIsModemReady(false);
                    PhoneClient.RestartPhoneClient();
                }
                catch (Exception exception)
                {
                    if (_logger != null)
                    {
                        _logger.Error(exception.ToString());
                    }
                }
                finally
                {
                    _logger.Info("OnEventUSBDisconnected In finally start the modem.");
                    MyFileSystemWatcher.SetIsModemReady(false);
                }
            }
           
        }

        void OnModemQualityUpdate(object sender, ModemQualityEventArgs eventArgs)
        {
            _logger.Info("Notify CommunicatorII new Modem quality " + eventArgs.GetModemQuality());
            String stringSignalQuality = eventArgs.GetModemQuality();
            // Case-sensitive substring checks: "Signal poor" pauses sending, while "Poor" or any
            // other text resumes it. The quality text is forwarded either way.
            if (stringSignalQuality.Contains("NoSignal") || stringSignalQuality.Contains("poor"))
            {
                MyFileSystemWatcher.SetIsModemReady(false);
            }
            else
            {
                MyFileSystemWatcher.SetIsModemReady(true);
            }
            NotifyAlarmServer.Instance.CreateMsgModemQuality(eventArgs.GetModemQuality());
        }
        void OnModemParameters(ModemParametersEventArgs eventArgs)
        {
            _logger.Info("Notify CommunicatorII Modem parameters " + eventArgs.GetModemDescription());
            // Only the modem number goes to the alarm server; the description is just logged.
            NotifyAlarmServer.Instance.SendModemNumber(eventArgs.GetModemNumber());
        }

        public void ClosePhoneClientPort()
        {
            _logger.Info("On stop close the phone Client");
            try
            {
                // We go here only if the device is connected.
                if (PhoneClient._singletonClient != null)
                {
                    _logger.Info("Modem is connected");
                    // Called from the service stop path; nothing in this class restarts the client
                    // after this.
                    PhoneClient._singletonClient.ClosePhone();
                }
                else
                {
                    _logger.Info("Modem is NOT connected");
                }
            }
            catch (Exception)
            {
                _logger.Error("Failed in OnStop");
            }
            _logger.Info("Exit The SMSSender service");
          
        }
    }
}
