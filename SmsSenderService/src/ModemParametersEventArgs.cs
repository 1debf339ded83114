using System;

namespace SmsSenderService
{
    /// <summary>
    /// The connected modem's description (maker and model) and the phone number of its SIM.
    /// </summary>
    public class ModemParametersEventArgs : EventArgs
    {
        private readonly string _modemDescription;
        private readonly string _modemNumber;

        public ModemParametersEventArgs(string modemDescription, string modemNumber)
        {
            _modemDescription = modemDescription;
            _modemNumber = modemNumber;
        }

        public string GetModemDescription()
        {
            return _modemDescription;
        }

        public string GetModemNumber()
        {
            return _modemNumber;
        }
    }
}
