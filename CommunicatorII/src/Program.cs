using System;
using System.ServiceProcess;
using System.Windows.Forms;
using CommunicatorIICommon;

namespace CommunicatorII
{
    public static class Program
    {
        /// <summary>
        /// As a service: mono-service CommunicatorII.exe; on the console (with its debug form): mono CommunicatorII.exe console
        /// </summary>
        public static void Main(string[] args)
        {
            if (args.Length > 0 && args[0].Equals("console", StringComparison.OrdinalIgnoreCase))
                new AlarmService().StartConsole();
            else
                ServiceBase.Run(new AlarmService());
        }
    }

    /// <summary>What the service starts before its jobs: the log level of its configuration.</summary>
    public static class DorbeVanUtilities
    {
        public static void Start()
        {
            switch (ObjectFactory.Container.LogLevel)
            {
                case "0":
                    Log4NetHelper.LogLevel = log4net.Core.Level.Debug;
                    break;
                case "1":
                    Log4NetHelper.LogLevel = log4net.Core.Level.Info;
                    break;
                default:
                    Log4NetHelper.LogLevel = log4net.Core.Level.Error;
                    break;
            }
        }
    }

    /// <summary>The console start's window: the active alarms, refreshed every few seconds; closing it stops the service.</summary>
    public class FormDebugOnly : Form
    {
        private readonly ListBox _alarms = new ListBox { Dock = DockStyle.Fill };
        private readonly Timer _timer = new Timer { Interval = 5000 };

        public FormDebugOnly()
        {
            Text = "CommunicatorII";
            Controls.Add(_alarms);
            _timer.Tick += (sender, e) => Refill();
            _timer.Start();
            FormClosed += (sender, e) => Environment.Exit(0);
        }

        private void Refill()
        {
            try
            {
                _alarms.Items.Clear();
                foreach (ActiveAlarmsTable alarm in ObjectFactory.CreateType<DbActiveAlarmsExtended>())
                    _alarms.Items.Add(alarm.ToString());
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
        }
    }
}
