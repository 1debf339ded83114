// Stand-in for the outside GSM-modem library's modem class (namespace FJR.Sms):
// talks AT commands to a GSM modem over a serial port. Only what SmsSenderService calls.
// Mono's SerialPort cannot open a pseudo-terminal (it sets the DTR line, which a pty refuses), so a port
// that SerialPort refuses is opened as the plain device file it is; both are read by one reader thread.
using System;
using System.IO;
using System.IO.Ports;
using System.Text;
using System.Threading;

namespace FJR.Sms
{
    public class GsmException : Exception
    {
        public GsmException(string message) : base(message) { }
    }

    public class GsmModem : IDisposable
    {
        private const char CtrlZ = (char)26;
        private readonly SerialPort _port;
        private readonly object _sync = new object();
        private readonly StringBuilder _received = new StringBuilder();
        private Stream _stream, _input;
        private volatile bool _lost;

        public string PortName => _port.PortName;

        /// <summary>True while the port is open and the modem has not gone (unplugged: its device file closed).</summary>
        public bool IsOpen => _stream != null && !_lost;

        public int CommandTimeout { get; set; } = 5000;

        public GsmModem(string portName, int baudRate)
        {
            _port = new SerialPort(portName, baudRate, Parity.None, 8, StopBits.One)
            {
                Handshake = Handshake.RequestToSend, // GSM modems flow-control by RTS/CTS; a pseudo-terminal takes no modem-line ioctl either
                WriteTimeout = 2000
            };
        }

        /// <summary>Opens the port and checks that a modem answers (AT, echo off, text mode).</summary>
        public void Open()
        {
            try
            {
                _port.Open();
                _stream = _input = _port.BaseStream;
            }
            catch (IOException)
            {
                // One stream reads and another writes: a FileStream that does both drops what it had read ahead.
                _input = new FileStream(_port.PortName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1);
                _stream = new FileStream(_port.PortName, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1);
            }
            _lost = false;
            new Thread(ReadLoop) { IsBackground = true, Name = "GsmModem " + _port.PortName }.Start();
            Execute("AT");
            Execute("ATE0");
            Execute("AT+CMGF=1");
        }

        public void Close()
        {
            Stream stream = _stream, input = _input;
            _stream = _input = null;
            if (_port.IsOpen)
                _port.Close();
            else
            {
                stream?.Dispose();
                input?.Dispose();
            }
        }

        public void Dispose() => Close();

        /// <summary>Sends one command and returns the answer without its final OK; ERROR or silence throws.</summary>
        public string Execute(string command)
        {
            lock (_sync)
            {
                Write(command + "\r");
                return ReadAnswer("\r\nOK\r\n");
            }
        }

        /// <summary>Received signal strength (AT+CSQ): 0..31, 99 when unknown.</summary>
        public int GetSignalStrength()
        {
            string answer = Execute("AT+CSQ");
            int start = answer.IndexOf("+CSQ:", StringComparison.Ordinal);
            if (start < 0)
                throw new GsmException("No +CSQ in answer: " + answer);
            string value = answer.Substring(start + 5).Split(',')[0].Trim();
            return int.Parse(value);
        }

        /// <summary>The SIM's own number (AT+CNUM), empty when the SIM holds none.</summary>
        public string GetSubscriberNumber()
        {
            string answer = Execute("AT+CNUM");
            string[] fields = answer.Split(',');
            return fields.Length > 1 ? fields[1].Trim().Trim('"') : string.Empty;
        }

        /// <summary>Maker and model (AT+CGMI, AT+CGMM).</summary>
        public string GetDescription()
        {
            return (Execute("AT+CGMI").Trim() + " " + Execute("AT+CGMM").Trim()).Trim();
        }

        /// <summary>Sends a text message (AT+CMGS); unicode sends it as UCS2 hex.</summary>
        public void SendSms(string number, string text, bool unicode)
        {
            lock (_sync)
            {
                Execute(unicode ? "AT+CSCS=\"UCS2\"" : "AT+CSCS=\"GSM\"");
                Execute(unicode ? "AT+CSMP=17,167,0,8" : "AT+CSMP=17,167,0,0");
                string to = unicode ? ToUcs2Hex(number) : number;
                string body = unicode ? ToUcs2Hex(text) : text;
                Write("AT+CMGS=\"" + to + "\"\r");
                ReadAnswer("> ");
                Write(body + CtrlZ);
                string answer = ReadAnswer("\r\nOK\r\n", 60000);
                if (!answer.Contains("+CMGS:"))
                    throw new GsmException("Message not accepted: " + answer);
            }
        }

        /// <summary>Rings a number for the given time, then hangs up (ATD, ATH).</summary>
        public void Dial(string number, TimeSpan ringFor)
        {
            lock (_sync)
            {
                Execute("ATD" + number + ";");
                Thread.Sleep(ringFor);
                Execute("ATH");
            }
        }

        private static string ToUcs2Hex(string text)
        {
            var builder = new StringBuilder();
            foreach (char c in text)
                builder.Append(((int)c).ToString("X4"));
            return builder.ToString();
        }

        private void Write(string text)
        {
            Stream stream = _stream;
            if (stream == null || _lost)
                throw new GsmException("The modem on " + _port.PortName + " is not connected");
            lock (_received)
                _received.Clear();
            byte[] bytes = Encoding.ASCII.GetBytes(text);
            stream.Write(bytes, 0, bytes.Length);
            stream.Flush();
        }

        private void ReadLoop()
        {
            Stream stream = _input;
            var buffer = new byte[256];
            try
            {
                int count;
                while ((count = stream.Read(buffer, 0, buffer.Length)) > 0)
                {
                    lock (_received)
                    {
                        _received.Append(Encoding.ASCII.GetString(buffer, 0, count));
                        Monitor.PulseAll(_received);
                    }
                }
            }
            catch (Exception)
            {
            }
            if (stream == _input)
                _lost = true;
            lock (_received)
                Monitor.PulseAll(_received);
        }

        private string ReadAnswer(string end, int timeout = 0)
        {
            DateTime deadline = DateTime.Now.AddMilliseconds(timeout > 0 ? timeout : CommandTimeout);
            lock (_received)
            {
                while (true)
                {
                    string text = _received.ToString();
                    if (text.Contains(end))
                        return text.Substring(0, text.IndexOf(end, StringComparison.Ordinal));
                    if (text.Contains("ERROR"))
                        throw new GsmException("Modem answered: " + text.Trim());
                    TimeSpan left = deadline - DateTime.Now;
                    if (_lost || left <= TimeSpan.Zero)
                        throw new GsmException("No answer from the modem on " + _port.PortName);
                    Monitor.Wait(_received, left);
                }
            }
        }
    }
}
