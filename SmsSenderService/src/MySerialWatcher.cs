using System;
using System.Threading;

namespace SmsSenderService
{
    /// <summary>
    /// Watches the modem's serial port: when the modem is unplugged (its port gone or closed), raises
    /// PhoneClient's USB disconnected event once, until ChangeClient hands it the reconnected modem.
    /// </summary>
    public class MySerialWatcher
    {
        private static readonly TimeSpan CheckPeriod = TimeSpan.FromSeconds(2);
        private PhoneClient _client;
        private readonly Timer _timer;

        public MySerialWatcher(PhoneClient client)
        {
            _client = client;
            _timer = new Timer(Check, null, CheckPeriod, CheckPeriod);
        }

        public void ChangeClient(PhoneClient client)
        {
            _client = client;
        }

        private void Check(object state)
        {
            PhoneClient client = _client;
            if (client == null || client.IsConnected)
            {
                return;
            }
            _client = null;
            PhoneClient.OnUSBDisconnected();
        }
    }
}
