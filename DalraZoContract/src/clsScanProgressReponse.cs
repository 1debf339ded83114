namespace DalraZo.Contract
{
    /// <summary>
    /// Contains information about House for MarkScanProgres method
    /// </summary>
    public class clsScanProgressReponse
    {
        public int HouseNumber { get; set; }

        public Velvono.Interfaces.Models.clsScanedHouse ScanedHouse { get; set; }
        

    }
}
