namespace Velvono.Interfaces.Models
{
    public class ComTestCallArguments
    {
        public string ComPort;
        public int Baudrate;
        public int HouseNumber;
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
