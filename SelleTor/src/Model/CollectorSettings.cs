using System.Collections.Generic;

namespace SelleTor.Model
{
    public class CollectorSettings
    {
        public CollectorSettings()
        {

        }

        public CollectorSettings(
            string ftpHostAddress,
            int ftpPortNumber,
            string ftpTargetFolder,
            string ftpUserName,
            string ftpPassword,
            string email,
            string subject,
            List<ExportTypeEnum> exportTypes,
            List<DeliveryTypeEnum> deliveryTypes,
            string localFolderForSavedFile,
            List<int> selectedHousesForMainScreenCollection,
            Dictionary<int, Dictionary<int, string>> selectedHistoryTablesByHouses,
            Dictionary<int, string> dicMTecHousesDeviceIds)
        {
            FtpHostAddress = ftpHostAddress;
            FtpPortNumber = ftpPortNumber;
            FtpTargetFolder = ftpTargetFolder;
            FtpUserName = ftpUserName;
            FtpPassword = ftpPassword;
            Email = email;
            Subject = subject;
            DeliveryTypes = deliveryTypes;
            ExportTypes = exportTypes;
            LocalFolderForSavedFile = localFolderForSavedFile;
            SelectedHousesForMainScreenCollection = selectedHousesForMainScreenCollection;
            SelectedHistoryTablesByHouses = selectedHistoryTablesByHouses;
            DicMTecHousesDeviceIds = dicMTecHousesDeviceIds;
        }

        public string FarmName { get; set; }

        public string FtpHostAddress { get; set; }

        public int FtpPortNumber { get; set; }

        public string FtpTargetFolder { get; set; }

        public string FtpUserName { get; set; }

        public string FtpPassword { get; set; }

        public string Email { get; set; }

        public string Subject { get; set; }

        public List<ExportTypeEnum> ExportTypes { get; set; }

        public List<DeliveryTypeEnum> DeliveryTypes { get; set; }

        public List<int> SelectedHousesForMainScreenCollection { get; set; }

        public Dictionary<int, Dictionary<int, string>> SelectedHistoryTablesByHouses { get; set; }

        public Dictionary<int, string> DicMTecHousesDeviceIds { get; set; }

        public bool IsAutoCollect { get; set; }

        public bool IsAllowChangeData { get; set; }

        public string LocalFolderForSavedFile { get; set; } = string.Empty;
    }
}
