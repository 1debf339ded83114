using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;

namespace DalraZoWebAppBL.Tests
{
    /// <summary>Accepts one SMTP session on 127.0.0.1 and hands back what was sent, the body decoded.</summary>
    public static class SmtpListener
    {
        public static Task<string> ReceiveOneMail(out int outPort)
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            outPort = ((IPEndPoint)listener.LocalEndpoint).Port;
            return Task.Run(() =>
            {
                var received = new StringBuilder();
                var body = new StringBuilder();
                using (var client = listener.AcceptTcpClient())
                using (var reader = new StreamReader(client.GetStream()))
                using (var writer = new StreamWriter(client.GetStream()) { AutoFlush = true, NewLine = "\r\n" })
                {
                    writer.WriteLine("220 127.0.0.1 ready");
                    bool isData = false, isBody = false;
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        received.AppendLine(line);
                        if (isData)
                        {
                            if (line == ".") { isData = false; writer.WriteLine("250 queued"); }
                            else if (isBody) body.Append(line);
                            else if (line.StartsWith("Content-Transfer-Encoding: base64")) isBody = true;
                            continue;
                        }
                        if (line.StartsWith("DATA")) { isData = true; writer.WriteLine("354 go on"); }
                        else if (line.StartsWith("QUIT")) { writer.WriteLine("221 bye"); break; }
                        else writer.WriteLine("250 ok");
                    }
                }
                listener.Stop();
                return received.ToString() + Encoding.UTF8.GetString(System.Convert.FromBase64String(body.ToString().Trim()));
            });
        }

        /// <summary>A language file of the multi-language manager: the English e-mail subjects.</summary>
        public static string WriteLanguageFile()
        {
            var languageFile = Path.GetTempFileName();
            File.WriteAllText(languageFile, "MsgTag\tENGLISH\nAP_Mail_Subject_CommboxAlarm\tAlarms of farm [GatewayName]\n");
            return languageFile;
        }
    }
}
