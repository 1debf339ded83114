using System;

namespace SmsSenderService
{
    /// <summary>
    /// The modem's signal quality (NoSignal, poor, fair, good or excellent), as PhoneClient reads it.
    /// </summary>
    public class ModemQualityEventArgs : EventArgs
    {
        private readonly string _modemQuality;

        public ModemQualityEventArgs(string modemQuality)
        {
            _modemQuality = modemQuality;
        }

        public string GetModemQuality()
        {
            return _modemQuality;
        }
    }
}
