/*
 * Runs the alarm communicator as a Windows service. OnStart records the build number, opens an
 * event-log source and brings up error handling, the working folders, the peripheral connectors,
 * the Quartz job scheduler, the web layer and the line modem. It then sends the modem its initial
 * parameters and starts two background threads. Work that talks to the web app runs on a pool
 * task, so OnStart does not wait for it. OnStop shuts down the scheduler and web layer and puts
 * the line modem back into its Preliminary state, while StartConsole runs the same start-up in an
 * ordinary process with a debug form.
 */
using Quartz;
using System;
using System.ComponentModel;
using System.Linq;
using System.ServiceProcess;
using CommunicatorII.LineModem;
using CommunicatorIICommon;
using SMSEmailSenderCommon;
using System.Diagnostics;
using System.Xml.Linq;
using CommunicatorII.SyncWithPeripheral;
using Quartz.Impl;
using System.Threading;
using System.Windows.Forms;

namespace CommunicatorII
{
    public class AlarmService : ServiceBase
    {
        /// <summary>
        /// Shared first-run delay for the jobs that start one minute after start-up.
        /// </summary>
        private static readonly TimeSpan OneMinuteSpan = TimeSpan.FromMinutes(1);
        /// <summary>
        /// Kept so OnStop can shut the scheduler down; it stays null if OnStart fails before
        /// StartScheduler, which is why OnStop checks it.
        /// </summary>
        private IScheduler _scheduler;
        /// <summary>
        /// Released in Dispose when set.
        /// </summary>
        private IContainer components;

        public AlarmService()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Prepares the database and the translation table, then builds the Quartz scheduler and
        /// queues each job with its first-run delay before starting it; the database version check
        /// and the CSV load both happen before any job is scheduled.
        /// </summary>
        private void StartScheduler()
        {
            ErrorHandler.DebugMessage("LOAD THE TRANSLATION FILE");
            AlarmsSqlCompactConnection alarmsSqliteConnection = new AlarmsSqlCompactConnection();
            ErrorHandler.DebugMessage("Call function CheckDBVersion ");
            // The build number passed here is the one OnStart stores with SetComm2Version, so
            // OnStart must set it before calling StartScheduler.
            alarmsSqliteConnection.CheckDBVersion(Extensions.GetComm2Version());

            String langDataTablePath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Alarms_LanguageText_export.csv");
            // The path is built from the executable's folder rather than the working directory,
            // which for a service is not the install folder.
            LanguageTextDataTable.LoadDataTableFromCsv(langDataTablePath, true);

            ISchedulerFactory schedFact = new StdSchedulerFactory();
            _scheduler = schedFact.GetScheduler();

            ScheduleManager scheduleManager = new ScheduleManager(_scheduler);
            // The listener is registered before any job is queued or the scheduler is started, so
            // it is in place for the first run of every job.
            RepeatableJobListener repeatableJobListener = new RepeatableJobListener(scheduleManager);
            _scheduler.ListenerManager.AddJobListener(repeatableJobListener);

            // Queued with no delay argument; the other jobs get explicit delays from one second to
            // 24 hours, which spreads their first runs out after start-up.
            scheduleManager.ScheduleOneTimeJob<ControllerJob>();
            scheduleManager.ScheduleOneTimeJob<RequestJob>(OneMinuteSpan);

            scheduleManager.ScheduleOneTimeJob<DigitalInputJob>(TimeSpan.FromSeconds(1));
            scheduleManager.ScheduleOneTimeJob<PowerStatusJob>(TimeSpan.FromSeconds(3));
            scheduleManager.ScheduleOneTimeJob<PoweBoardAlarmJob>(OneMinuteSpan);

            scheduleManager.ScheduleOneTimeJob<AlarmJob>(OneMinuteSpan);
            scheduleManager.ScheduleOneTimeJob<AsyncConectorJob>(TimeSpan.FromSeconds(20));
            scheduleManager.ScheduleOneTimeJob<ClearDbJob>(TimeSpan.FromHours(24));
            scheduleManager.ScheduleOneTimeJob<GeneratorSNMPJob>(OneMinuteSpan);
            // Jobs begin firing only here, so the two VersionManager calls after it may run while
            // jobs are already executing.
            scheduleManager.Start();
            VersionManager.updateDBWithFullServiceName(true);
            VersionManager.updateDBWithFullExecutableName();
        }

        /// <summary>
        /// Makes sure each working folder exists; only MyFolder also goes through CleanAll, and the
        /// parser, email, SMS, power and push-notification folders are only created.
        /// </summary>
        private static void InitContainer()
        {
            ConfigContainer container = ObjectFactory.Container;
            container.MyFolder.CreateAll();
            container.MyFolder.CleanAll();
            container.ParserFolder.CreateAll();
            container.EmailFolder.CreateAll();
            container.SmsFolder.CreateAll();
            container.PowerFolder.CreateAll();
            container.PushNotificationFolder.CreateAll();
        }

        /// <summary>
        /// Appends the product version to the service display name through WMI; a failure is only
        /// logged, so start-up carries on.
        /// </summary>
        private static void ChangeDisplayName()
        {
            try
            {
                // We suffix on the version number so there is no need to go into Task Manager to see what version is running.
                string newDisplayNamePlusVersion = "CommunicatorII" + " " + Application.ProductVersion;
                // The first argument has to match the ServiceName set in InitializeComponent,
                // because it picks which service gets renamed.
                WMIServiceAPI.UpdateServiceDisplayName("CommunicatorII", newDisplayNamePlusVersion);
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
        }

        /// <summary>
        /// Runs the whole start-up on the calling thread, apart from the pool task and the two
        /// threads started at the end.
        /// </summary>
        protected override void OnStart(string[] args)
        {

            // Takes the fourth dot-separated field of the assembly file version as the build
            // number; a file version with fewer than four fields throws here, before any logging
            // is set up.
            Extensions.SetComm2Version(Convert.ToInt32(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion.Split(".".ToCharArray())[3]));
            // The event source is registered once under the CommunicatorIILogs log, and later
            // starts reuse it.
            if (!EventLog.SourceExists("MySource"))
            {
                EventLog.CreateEventSource("MySource", "CommunicatorIILogs");
                Console.WriteLine("CreatedEventSource");
                Console.WriteLine("Continuing startup with the new source.");
            }
            EventLog eventLog1 = new EventLog();
            eventLog1.Source = "MySource";
            // Each start-up step below is followed by an event-log entry, so if start-up stops,
            // the last entry shows which step was reached.
            eventLog1.WriteEntry("Writing to event log.");


            ErrorHandler.Init();
            eventLog1.WriteEntry("After Error handler Init");
            DorbeVanUtilities.Start();
            eventLog1.WriteEntry("After DorbeVanUtilities.Start");
            ChangeDisplayName();
            eventLog1.WriteEntry("After ChangeDisplayName();");
            InitContainer();
            eventLog1.WriteEntry("After InitContainer();");
            SyncConnector.Init();
            PowerSyncConnector.Init();
            eventLog1.WriteEntry("After SyncConnector.Init();");
            StartScheduler(); 
            eventLog1.WriteEntry("After StartScheduler()");
            WebFactory.Start();
            eventLog1.WriteEntry("After WebFactory.Start()");
            DbHardwareProfile DBHardware = ObjectFactory.CreateType<DbHardwareProfile>();
            // Resets the SMS, signal-quality and line-modem entries before the modem is
            // initialized, so the table keeps no values from an earlier run.
            DBHardware.UpdateHardwareProfileTable("Sms", Convert.ToString(false));
            DBHardware.UpdateHardwareProfileTable("modem_quality", "NoSignal");
            DBHardware.UpdateHardwareProfileTable("LineModem", Convert.ToString(false));

            LineModemContext.Instance.InitializeModem();

            // sendMsg becomes true only if every step up to SetInitialParameters completes without
            // an exception; with no operators the number stays empty and the message is still
            // sent.
            string SMSNumber = string.Empty;
            bool sendMsg = false;
            try
            {
                DbOperators dbOperators = ObjectFactory.CreateType<DbOperators>();
                if (dbOperators.Count() > 0)
                {
                    SMSNumber = dbOperators.GetDataTable().Rows[0]["PhoneNumber"].ToString(); // Send the first operator number.
                }

                LineModemSetInitialParameters initialParametersMessage = new LineModemSetInitialParameters();
                ErrorHandler.DebugMessage("InitialParameters Sending Msg SetInitialParameters Tel number is " + SMSNumber);
                // Used when the alarm settings table is empty or its value cannot be converted;
                // the inner catch keeps a bad value from cancelling the whole message.
                int countryOfInstallation = 24;
                DbAlarmSettings alarmSettingsTable = ObjectFactory.CreateType<DbAlarmSettings>();
                if (alarmSettingsTable.Count() > 0)
                {                    
                   try
                    {
                        countryOfInstallation = Convert.ToInt32(alarmSettingsTable.GetDataTable().Rows[0]["CountryOfInstallation"]);
                    }
                    catch (Exception e)
                    {
                        ErrorHandler.ProcessException(e);
                    }
                }
                // Convert.ToByte throws OverflowException for a country value outside 0 to 255,
                // and the outer catch turns that into the error message below.
                initialParametersMessage.SetInitialParameters(Convert.ToByte(countryOfInstallation), 180, 6, 0, 10, 1, SMSNumber);
                sendMsg = true;
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
            if (!sendMsg)
            {
                ErrorHandler.ErrorMessage("Error sending Initial msg to Moden, check that you have valid Tel number for first operator and country of installation in alarm settings");
            }
            // Returns at once because the web-app work runs on a pool task, so the alarm threads
            // below start without waiting for it.
            CompliteInitalizationProccess();
            try
            {
                // Background threads: their loops never end, and a foreground one keeps the process up after OnStop.
                Thread thr = new Thread(AlarmsSendToOperators.SendActiveAlarmsToOperator) { IsBackground = true };
                thr.Start();
            }
            catch (Exception)
            {
                eventLog1.WriteEntry("Error creating the sending thread");
            }
            try
            {
                // As with the sending thread, a failure to create or start it only goes to the
                // event log, here with the exception text.
                Thread thr = new Thread(AlarmCallToVoiceModem.CallOperatorToPlayTheAlarm) { IsBackground = true };
                thr.Start();
            }
            catch (Exception e)
            {
                eventLog1.WriteEntry("Error creating the LineModem calling thread" + e);
            }
        }

        /// <summary>
        /// On a pool task, first launches the start-up table download, which returns immediately,
        /// then pushes power management and the hardware profile to the web app, so these may run
        /// before the start-up tables are read; the gateway XML is read into the profile table
        /// before the profile is sent.
        /// </summary>
        private void CompliteInitalizationProccess()
        {
            var task = System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                GetStartUpTablesInNewTask();

                ClsConnectToWebApp.SetPowerManagmentToWebApp();
                ReadXMLAndUpdateHardwareProfile();
                ClsConnectToWebApp.SetHardwareProfileToWebApp();
                ServerCommunicateWithPeripherals serCommWithPeripherals = new ServerCommunicateWithPeripherals();
                PowerBoardVersion powerBoard = new PowerBoardVersion();
                WatchDogManager WDM = new WatchDogManager();
            });
        }

        /// <summary>
        /// Starts a separate pool task that retries the start-up table download every five seconds
        /// until it reports success, and returns as soon as that task is started; an exception ends
        /// the retries for good and is only logged.
        /// </summary>
        private void GetStartUpTablesInNewTask()
        {
            var taskForWebApp = System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                bool completeReading = false;
                try
                {
                    do
                    {
                        completeReading = ClsConnectToWebApp.GetStartUpTablesFromWebAppAndUpdateDB();
                        if (!completeReading)
                        {
                            System.Threading.Thread.Sleep(5000);
                        }
                    }
                    while (!completeReading);

                }
                catch (Exception e)
                {
                    ErrorHandler.ProcessException(e);
                }
            });
        }

        protected override void OnStop()
        {
            if (_scheduler != null)
                _scheduler.Shutdown();
            WebFactory.Stop();
            LineModemContext.Instance.SetNewState(new Preliminary()); // a call's polling of the line modem (PasswordConfirm, PlayVoice) ends with its state
        }

        /// <summary>
        /// Debug entry point: runs OnStart directly, then Application.Run blocks on the debug form
        /// until it closes, and the infinite sleep keeps the process alive after that.
        /// </summary>
        public void StartConsole()
        {
            OnStart(new string[0]);
            Application.Run(new FormDebugOnly());
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>
        /// Copies the ComPort and Baudrate values from GWCM_config.xml in the gateway parser folder
        /// into the hardware profile as com_port and baud_rate.
        /// </summary>
        private void ReadXMLAndUpdateHardwareProfile()
        {
            string Parser_GwcmFolder = string.Empty;
            try
            {
                Parser_GwcmFolder = ObjectFactory.Container.Parser_GwcmFolder;
                // A null, empty or missing folder only logs an error; a missing file or bad XML
                // throws from XDocument.Load and is logged by the catch.
                if (Parser_GwcmFolder != string.Empty && Parser_GwcmFolder != null && System.IO.Directory.Exists(Parser_GwcmFolder))
                {
                    string filePath = System.IO.Path.Combine(Parser_GwcmFolder, "GWCM_config.xml");
                    DbHardwareProfile DBHardware = ObjectFactory.CreateType<DbHardwareProfile>();
                    XDocument output = XDocument.Load(filePath);
                    // Only grandchildren of the root element are checked, so a ComPort or Baudrate
                    // placed directly under the root or deeper is ignored.
                    foreach (XElement element in output.Root.Elements())
                    {
                        foreach (XElement sub_element in element.Elements())
                        {
                            if (sub_element.Name == "ComPort")
                            {
                                DBHardware.UpdateHardwareProfileTable("com_port", sub_element.Value);
                            }
                            if (sub_element.Name == "Baudrate")
                            {
                                DBHardware.UpdateHardwareProfileTable("baud_rate", sub_element.Value);
                            }
                        }
                    }
                }
                else
                {
                    ErrorHandler.ErrorMessage("Error finding Gateway folder " + Parser_GwcmFolder);
                }
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
        }

        /// <summary>
        /// Standard ServiceBase dispose pattern: components are released only on an explicit
        /// Dispose, not from a finalizer.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            // 
            // AlarmService
            // 
            this.ServiceName = "CommunicatorII";
        }
    }
}
