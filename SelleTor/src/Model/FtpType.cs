using System.Xml.Serialization;

namespace SelleTor.Model
{
    public enum FtpType
    {
        Email,
        Ftp,
        Sftp,
        // the collector's upload settings when no delivery is chosen (DalraZoGatewayBL's clsSvc_Collect)
        NoUploadData
    }
}
