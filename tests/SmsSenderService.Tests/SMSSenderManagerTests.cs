using System.IO;
using System.Linq;
using System.Threading;
using Xunit;

namespace SmsSenderService.Tests
{
    public class SMSSenderManagerTests : IClassFixture<ModemFixture>
    {
        private readonly ModemFixture _modem;

        public SMSSenderManagerTests(ModemFixture modem)
        {
            _modem = modem;
            ModemFixture.WaitFor(() => _modem.ModemState("Sms") == "True" && PhoneClient._singletonClient != null);
        }

        [Fact]
        public void MessagesDroppedInTheInBoxReachTheModemAndTheEventsTable()
        {
            string first = _modem.DropMessage("sms", "+15551230001", "Farm 1\r\nHouse 2 high temperature");
            string second = _modem.DropMessage("sms", "+15551230002", "Farm 1\r\nHouse 3 low pressure");

            ModemFixture.WaitFor(() => _modem.SentByModem().Contains("+15551230002\tFarm 1\\r\\nHouse 3 low pressure"));
            ModemFixture.WaitFor(() => _modem.SentByModem().Contains("+15551230001\tFarm 1\\r\\nHouse 2 high temperature"));
            ModemFixture.WaitFor(() => _modem.Events().Count(text => text.StartsWith("Success sending : " + first + " sms To +15551230001 Content: Farm 1")) == 1);
            ModemFixture.WaitFor(() => _modem.Events().Any(text => text.StartsWith("Success sending : " + second + " sms To +15551230002")));
            Assert.True(File.Exists(_modem.SmsFolder.OutBox.FullFileName(first)));
            Assert.False(File.Exists(_modem.SmsFolder.InBox.FullFileName(first)));
        }

        [Fact]
        public void TheModemsStateNumberAndSignalReachCommunicatorII()
        {
            Assert.Equal("True", _modem.ModemState("Sms"));
            Assert.Equal(ModemFixture.OwnNumber, _modem.ModemState("ModemNumber"));
            Assert.Equal("good", _modem.ModemState("modem_quality"));
        }

        [Fact]
        public void AMessageWithNoNumberIsRefusedNotSentToItsKey()
        {
            string name = _modem.DropMessage("sms", "", "Farm 1");

            ModemFixture.WaitFor(() => _modem.Events().Any(text => text.StartsWith("Failed to Send SMS to  " + name)));
            Assert.DoesNotContain(_modem.SentByModem(), line => line.StartsWith(name.Split('$')[2] + "\t"));
        }

        [Fact]
        public void TextOutsideAsciiIsSentWhole()
        {
            _modem.DropMessage("sms", "+15551230004", "Ферма 1: Дом 2 жарко");

            ModemFixture.WaitFor(() => _modem.SentByModem().Contains("+15551230004\tФерма 1: Дом 2 жарко"));
        }

        [Fact]
        public void CallSmsRingsTheNumber()
        {
            _modem.DropMessage("Callsms", "+15551230005", "Farm 1");

            ModemFixture.WaitFor(() => _modem.SentByModem().Contains("CALL\t+15551230005"));
        }

        [Fact]
        public void AnUnpluggedModemHoldsTheMessagesUntilItIsBackAndAPoorSignalHoldsTheNewOnes()
        {
            int disconnections = _modem.Events().Count(text => text == "Modem has been disconnected");
            _modem.UnplugModem();
            ModemFixture.WaitFor(() => _modem.ModemState("Sms") == "False");
            ModemFixture.WaitFor(() => _modem.Events().Count(text => text == "Modem has been disconnected") == disconnections + 1);

            string waiting = _modem.DropMessage("sms", "+15551230006", "Farm 1\r\nHouse 4 door open");
            Thread.Sleep(3000);
            Assert.True(File.Exists(_modem.SmsFolder.InBox.FullFileName(waiting)));

            _modem.PlugModem(5);
            ModemFixture.WaitFor(() => _modem.SentByModem().Contains("+15551230006\tFarm 1\\r\\nHouse 4 door open"));
            ModemFixture.WaitFor(() => _modem.ModemState("modem_quality") == "poor");
            string held = _modem.DropMessage("sms", "+15551230007", "Farm 1\r\nHouse 5 door open");
            Thread.Sleep(3000);
            Assert.True(File.Exists(_modem.SmsFolder.InBox.FullFileName(held)));

            _modem.UnplugModem();
            ModemFixture.WaitFor(() => _modem.ModemState("Sms") == "False");
            _modem.PlugModem(18);
            ModemFixture.WaitFor(() => _modem.SentByModem().Contains("+15551230007\tFarm 1\\r\\nHouse 5 door open"));
            Assert.Equal("good", _modem.ModemState("modem_quality"));
        }

        [Fact]
        public void StopClosesTheModemsPort()
        {
            PhoneClient client = PhoneClient._singletonClient;

            _modem.Manager.ClosePhoneClientPort();

            Assert.False(client.IsConnected);
            // The serial port's watcher takes the closed port for an unplugged modem and connects again.
            ModemFixture.WaitFor(() => PhoneClient._singletonClient != null && PhoneClient._singletonClient != client);
        }
    }
}
