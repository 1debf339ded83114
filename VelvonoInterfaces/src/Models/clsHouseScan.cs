namespace Velvono.Interfaces.Models
{
    public class clsHouseScan
    {
        public int intHouseNumber;
        public eScanUpdateType eScanUpdateType;
        public eScanUpdateResult eScanUpdateResult;
        public eScanUpdateMessage eScanUpdateMessage;
        public string strController;
        public string strControllerType;

        public clsHouseScan() { }

        public clsHouseScan(int intHouseNumber, eScanUpdateType eScanUpdateType, eScanUpdateResult eScanUpdateResult, eScanUpdateMessage eScanUpdateMessage, string strController = "", string strControllerType = "")
        {
            this.intHouseNumber = intHouseNumber;
            this.eScanUpdateType = eScanUpdateType;
            this.eScanUpdateResult = eScanUpdateResult;
            this.eScanUpdateMessage = eScanUpdateMessage;
            this.strController = strController;
            this.strControllerType = strControllerType;
        }
    }
}
