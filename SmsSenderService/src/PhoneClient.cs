using System;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Threading;
using CommunicatorIICommon;
using FJR.Sms;
using log4net;
using SMSEmailSenderCommon;
using SMSSender;

namespace SmsSenderService
{
    /// <summary>
    /// The GSM modem on the configured COM port (sms/comport, sms/baudrate): sends the queue's messages through it,
    /// and tells when it is ready, its number, its signal quality and when it is unplugged.
    /// </summary>
    public class PhoneClient : ICommunicationClient
    {
        public static PhoneClient _singletonClient;

        public static event Action EventModemReady;
        public static event EventHandler<ModemQualityEventArgs> EventModemQualitySignal;
        public static event Action<ModemParametersEventArgs> EventModemParameters;
        public static event Action EventUSBDisconnected;

        private static readonly ILog Logger = LogManager.GetLogger(typeof(PhoneClient));
        private static readonly object RestartLock = new object();
        private static readonly TimeSpan RetryPeriod = TimeSpan.FromSeconds(5);
        private static readonly TimeSpan CallRingTime = TimeSpan.FromSeconds(20);
        private static Thread _connecting;

        private readonly GsmModem _modem;

        private PhoneClient(string portName, int baudRate)
        {
            _modem = new GsmModem(portName, baudRate);
        }

        public string PortName => _modem.PortName;

        /// <summary>
        /// False once the modem is unplugged: its port is gone or closed.
        /// </summary>
        public bool IsConnected => _modem.IsOpen && (File.Exists(PortName) || SerialPort.GetPortNames().Contains(PortName));

        /// <summary>
        /// Closes the modem in use and connects again in the background, retrying until a modem answers.
        /// </summary>
        public static void RestartPhoneClient()
        {
            lock (RestartLock)
            {
                _singletonClient?.ClosePhone();
                _singletonClient = null;
                if (_connecting != null && _connecting.IsAlive)
                {
                    return;
                }
                _connecting = new Thread(Connect) { IsBackground = true, Name = "PhoneClient connect" };
                _connecting.Start();
            }
        }

        private static void Connect()
        {
            PhoneClient client = null;
            string description = string.Empty, number = string.Empty, quality = string.Empty;
            while (client == null)
            {
                var container = new ConfigContainer();
                client = new PhoneClient(container.ComPort, container.BaudRate);
                try
                {
                    client._modem.Open();
                    description = client._modem.GetDescription();
                    number = client._modem.GetSubscriberNumber();
                    quality = SignalQuality.Describe(client._modem.GetSignalStrength());
                }
                catch (Exception exception)
                {
                    Logger.Info("No modem answers on " + container.ComPort + ": " + exception.Message);
                    client.ClosePhone();
                    client = null;
                    Thread.Sleep(RetryPeriod);
                }
            }

            Logger.Info("Modem ready on " + client.PortName);
            _singletonClient = client;
            EventModemReady?.Invoke();
            EventModemQualitySignal?.Invoke(client, new ModemQualityEventArgs(quality));
            EventModemParameters?.Invoke(new ModemParametersEventArgs(description, number));
        }

        /// <summary>
        /// Raised by the serial port's watcher when the modem is unplugged.
        /// </summary>
        public static void OnUSBDisconnected()
        {
            EventUSBDisconnected?.Invoke();
        }

        /// <summary>
        /// Sends one message of the SMS folder; header is its file name: kind$number$key... where the kind is
        /// sms (sent as unicode when it needs to), smsText (plain text) or Callsms (rings the number).
        /// </summary>
        public bool Send(string header, string content)
        {
            string[] fields = header.Split('$'); // an empty number stays empty, and the modem refuses it
            string kind = fields[0].ToLower();
            string number = fields[1];
            try
            {
                if (kind == "callsms")
                {
                    _modem.Dial(number, CallRingTime);
                }
                else
                {
                    _modem.SendSms(number, content, kind != "smstext" && content.Any(c => c > 127));
                }
                Logger.Info("Sent " + header + " through the modem");
                return true;
            }
            catch (Exception exception) when (exception is GsmException || exception is IOException)
            {
                Logger.Error("Failed to send " + header + ": " + exception.Message);
                return false;
            }
        }

        public void ClosePhone()
        {
            _modem.Close();
        }
    }
}
