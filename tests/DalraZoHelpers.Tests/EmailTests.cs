using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using DalraZo.Helpers.Emails;
using Xunit;

namespace DalraZoHelpers.Tests
{
    public class EmailTests
    {
        /// <summary>Accepts one SMTP session on 127.0.0.1 and hands back what was sent.</summary>
        private static Task<string> receiveOneMail(out int outPort)
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            outPort = ((IPEndPoint)listener.LocalEndpoint).Port;
            return Task.Run(() =>
            {
                var received = new StringBuilder();
                using (var client = listener.AcceptTcpClient())
                using (var reader = new StreamReader(client.GetStream()))
                using (var writer = new StreamWriter(client.GetStream()) { AutoFlush = true, NewLine = "\r\n" })
                {
                    writer.WriteLine("220 127.0.0.1 ready");
                    bool isData = false;
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        received.AppendLine(line);
                        if (isData)
                        {
                            if (line == ".") { isData = false; writer.WriteLine("250 queued"); }
                            continue;
                        }
                        if (line.StartsWith("DATA")) { isData = true; writer.WriteLine("354 go on"); }
                        else if (line.StartsWith("QUIT")) { writer.WriteLine("221 bye"); break; }
                        else writer.WriteLine("250 ok");
                    }
                }
                listener.Stop();
                return received.ToString();
            });
        }

        [Fact]
        public void MailIsSentToTheSmtpServer()
        {
            int port;
            var received = receiveOneMail(out port);
            var mailer = new clsMngInsBase_Email("127.0.0.1", port, false, "user", "secret", "farm@127.0.0.1");

            var notifications = mailer.SendMail(new clsEmailData("farm@127.0.0.1", "owner@farm.test; vet@farm.test", null, null, "Alarm house 3", "Temperature high", eTextType.Text));

            Assert.Empty(notifications);
            Assert.True(received.Wait(10000));
            Assert.Contains("RCPT TO:<owner@farm.test>", received.Result);
            Assert.Contains("RCPT TO:<vet@farm.test>", received.Result);
            Assert.Contains("Subject: Alarm house 3", received.Result);
            Assert.Contains(System.Convert.ToBase64String(Encoding.UTF8.GetBytes("Temperature high")), received.Result);
        }

        [Fact]
        public void MailWithAWrongAddressIsNotSentAndTheAddressIsNamed()
        {
            var mailer = new clsMngInsBase_Email("127.0.0.1", 1, false, "user", "secret", "farm@127.0.0.1");

            var notifications = mailer.SendMail(new clsEmailData("farm@127.0.0.1", "owner@farm.test;not an address", null, null, "s", "b", eTextType.Text));

            var notification = Assert.Single(notifications);
            Assert.Equal("To", notification.FieldName);
            Assert.Equal("'not an address' is invalid emaill address", notification.Message);
        }
    }
}
