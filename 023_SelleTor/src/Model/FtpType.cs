using System.Xml.Serialization;

namespace SelleTor.Model
{
    public enum FtpType
    {
        Email,
        Ftp,
        Sftp
    }
}
