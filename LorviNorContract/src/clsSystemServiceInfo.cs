using System.IO;

namespace LorviNor.Contract
{
    public class clsSystemServiceInfo
    {
        public string ServiceName { get; set; }
        public string ServiceFolder { get; set; }
        public string ServiceExeName { get; set; }
        public string ServiceSourceConfigFolder { get; set; }
        public string ServiceTargetConfigFolder { get; set; }

        // The folders as they stand inside an update package (lower case, '/' separated).
        public string SourceUpdServiceFolder { get { return ServiceFolder?.ToLower().Replace("\\", "/"); } }
        public string SourceUpdServiceConfigFolder { get { return ServiceSourceConfigFolder?.ToLower().Replace("\\", "/"); } }

        public string GetServiceFullExePath(string prmProdPath)
        {
            return Path.Combine(prmProdPath, ServiceFolder, ServiceExeName);
        }
    }
}
