// Stand-in for the GSM modem device (not the project's code): answers the AT commands that the
// GSM-modem library stand-in sends, on one end of a socat pseudo-terminal pair, and keeps each message
// it is asked to send as one line "number<TAB>text" (CR and LF written as \r and \n) in a file.
// Usage: mono GsmModemDevice.exe <device end of the pty> <messages file> [own number] [AT+CSQ strength]
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace GsmModemDevice
{
    static class Program
    {
        static FileStream _port, _input;
        static string _messagesFile;
        static string _ownNumber = "+10000000000";
        static int _strength = 20;
        static bool _echo = true;
        static bool _ucs2;
        static string _recipient;
        static int _sent;

        static void Main(string[] args)
        {
            _messagesFile = args[1];
            if (args.Length > 2) _ownNumber = args[2];
            if (args.Length > 3) _strength = int.Parse(args[3]);
            // A pseudo-terminal end is opened as the device file it is (Mono's SerialPort refuses a pty).
            // One stream reads and another writes: a FileStream that does both drops what it had read ahead.
            _input = new FileStream(args[0], FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1);
            _port = new FileStream(args[0], FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1);
            Console.WriteLine("GSM modem stand-in on " + args[0]);
            var line = new StringBuilder();
            while (true)
            {
                int b = _input.ReadByte();
                if (b < 0) return;
                char c = (char)b;
                if (_recipient != null)
                {
                    if (c == (char)26) { Keep(line.ToString()); line.Clear(); }
                    else if (c == (char)27) { _recipient = null; line.Clear(); Reply("OK"); }
                    else line.Append(c);
                    continue;
                }
                if (_echo) Write(c.ToString());
                if (c == '\n') continue;
                if (c != '\r') { line.Append(c); continue; }
                string command = line.ToString().Trim();
                line.Clear();
                if (command.Length > 0) Answer(command);
            }
        }

        static void Reply(string text) => Write("\r\n" + text + "\r\n");

        static void Write(string text)
        {
            byte[] bytes = Encoding.ASCII.GetBytes(text);
            _port.Write(bytes, 0, bytes.Length);
            _port.Flush();
        }

        static void Answer(string command)
        {
            Console.WriteLine("<< " + command);
            string upper = command.ToUpperInvariant();
            if (upper == "AT" || upper == "ATH" || upper.StartsWith("AT+CMGF=") || upper.StartsWith("AT+CSMP="))
                Reply("OK");
            else if (upper == "ATE0" || upper == "ATE1") { _echo = upper == "ATE1"; Reply("OK"); }
            else if (upper.StartsWith("AT+CSCS=")) { _ucs2 = upper.Contains("UCS2"); Reply("OK"); }
            else if (upper == "AT+CSQ") { Reply("+CSQ: " + _strength + ",0"); Reply("OK"); }
            else if (upper == "AT+CNUM") { Reply("+CNUM: \"\",\"" + _ownNumber + "\",145"); Reply("OK"); }
            else if (upper == "AT+CGMI") { Reply("StandIn"); Reply("OK"); }
            else if (upper == "AT+CGMM") { Reply("GSM modem stand-in"); Reply("OK"); }
            else if (upper.StartsWith("ATD")) { Append("CALL\t" + command.Substring(3).TrimEnd(';')); Reply("OK"); }
            else if (upper.StartsWith("AT+CMGS=\""))
            {
                string recipient = Decode(command.Substring(9).TrimEnd('"'));
                if (recipient.TrimStart('+').Length == 0 || !recipient.TrimStart('+').All(char.IsDigit))
                {
                    Reply("+CMS ERROR: 304"); // not a phone number
                    return;
                }
                _recipient = recipient;
                Write("\r\n> ");
            }
            else Reply("ERROR");
        }

        static void Keep(string text)
        {
            Append(_recipient + "\t" + Decode(text).Replace("\r", "\\r").Replace("\n", "\\n"));
            Console.WriteLine("kept message to " + _recipient);
            _recipient = null;
            Reply("+CMGS: " + (++_sent));
            Reply("OK");
        }

        static void Append(string record) => File.AppendAllText(_messagesFile, record + "\n", new UTF8Encoding(false));

        static string Decode(string text)
        {
            if (!_ucs2) return text;
            var builder = new StringBuilder();
            for (int i = 0; i + 4 <= text.Length; i += 4)
                builder.Append((char)int.Parse(text.Substring(i, 4), NumberStyles.HexNumber));
            return builder.ToString();
        }
    }
}
