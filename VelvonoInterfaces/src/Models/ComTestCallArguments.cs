namespace Velvono.Interfaces.Models
{
    public class ComTestCallArguments
    {
        public string ComPort;
        public int Baudrate;
        public int HouseNumber;
        [System.NonSerialized] // the engine wrapper copies these arguments by JSON and keeps the callback itself
        public ComTestCallback ResponseCallBack;

        public ComTestCallArguments(string ComPort, int Baudrate, int HouseNumber,
                                    ComTestCallback ResponseCallBack)
        {
            this.ComPort = ComPort;
            this.Baudrate = Baudrate;
            this.HouseNumber = HouseNumber;
            this.ResponseCallBack = ResponseCallBack;
        }
    }
}
