using System.IO;
using CommunicatorIICommon;

namespace SmsSenderService
{
    /// <summary>
    /// Tells the Communicator II service the modem's state: one file per item (ModemState, ModemQuality, ModemNumber)
    /// in the Communicator's own InBox, rewritten with the latest value.
    /// </summary>
    public class NotifyAlarmServer
    {
        public static NotifyAlarmServer Instance { get; } = new NotifyAlarmServer();

        private readonly FolderGroup _folder = new ConfigContainer().MyFolder;

        public void CreateMsgModemOn()
        {
            Write("ModemState", "On");
        }

        public void CreateMsgModemOff()
        {
            Write("ModemState", "Off");
        }

        public void CreateMsgModemQuality(string modemQuality)
        {
            Write("ModemQuality", modemQuality);
        }

        public void SendModemNumber(string modemNumber)
        {
            Write("ModemNumber", modemNumber);
        }

        private void Write(string item, string value)
        {
            Directory.CreateDirectory(_folder.InBox);
            _folder.InBox.FullFileName(item + "$SmsSender").SafeWrite(value);
        }
    }
}
