using System.Collections.Generic;

namespace Velvono.Interfaces.Models
{
    public class GUIConfig
    {
        /// <summary>
        /// The controller limit used when no other MaxSiteControllers value is supplied.
        /// </summary>
        public const int DEFAULT_MAX_SITE_CONTROLLERS = 32;

        public string FarmName;
        public string WorkingFolder;
        public string GlobalFolderAvailbleForWritingFiles;
        public string ProtocolInboxFolder;
        public string ProtocolOutboxFolder;
        public string ProtocolErrorFolder;
        public string ProtocolCompleteFolder;
        public string GatewayInboxFolder;
        public string GatewayOutboxFolder;
        public string GatewayErrorFolder;
        public string GatewayCompleteFolder;
        public string COM_PORT;
        public int Baudrate;
        public int MaxSiteControllers;
        public int ClientLanguageIndex = 1;
        public eCommType CommunicationType;
        public bool IsOfflineCommunication = false;
        public eHouseType FarmType;

        public Dictionary<string, string> AppSettingsDictionary;
    }
}
