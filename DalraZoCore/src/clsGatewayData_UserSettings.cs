using Velvono.Interfaces.Models;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System;
using DalraZo.Helpers.Reflactions;
using System.Runtime.Serialization;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Contract.Enums;
using DalraZo.Core.Collect;
using DalraZo.Helpers.Enums;
using DalraZo.Contract;
using LorviNor.Contract;

namespace DalraZo.Core
{
    /// <summary>
    /// This object were divide to 2 main property groups:
    /// 1. That stored locally on the Gateway always.
    /// 2. That stored locally on the Gateway and on the Web server.
    /// </summary>
    [DataContract]
    public class clsGatewayData_UserSettings
    {
        #region Public Enums
        public enum eCommunicationServiceStatus
        {
            Unknuwn,
            Not_Configured,
            Configured_NotRunning,
            Running
        }
        #endregion

        #region Static - basic properties - that always stored locally
        /// <summary>
        /// This is the gateway identification string value
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string GatewayToken { get; set; }

        /// <summary>
        /// This is the gatewey name, it's read only from the config file
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string GatewayName { get; set; }

        /// <summary>
        /// This is the gatewey alias name, it's read only from the config file
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string GatewayAliasName { get; set; }

        /// <summary>
        /// This is the Gatewey type, it's read only from the config file
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public eHouseType GatewayType { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsDisableWebCommunicationOnCellularMode { get; set; }


        /// <summary>
        /// the serial com port baudrate when the Gatewey is of serial type
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public int Baudrate { get; set; }

        /// <summary>
        /// Gets or Sets name of Gateway Com Port.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string ComPort { get; set; }

        /// <summary>
        /// Gets or Sets boolean property for Activated Gateway.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsActivated { get; set; }

        /// <summary>
        /// Gets the total internet connection status Internet, Local Connection, Disconnected.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public eGateway_InternetConnection GatewayInternetConnection { get; set; }

        /// <summary>
        /// Gets the tb_account list.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public List<tb_Accounts> LstAccounts
        {
            get
            {
                List<tb_Accounts> retVal = new List<tb_Accounts>();

                if (DicAccounts != null && DicAccounts.Count > 0)
                {
                    retVal = DicAccounts.Values.ToList();
                }

                return retVal;
            }
        }

        /// <summary>
        /// Gets or sets push notification status.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsPushEnabled { get; set; }

        /// <summary>
        /// Gets or sets the push users list.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public List<clsPushUser> LstPushUsers { get; set; }


        /// <summary>
        /// Gets or sets user creation date.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public DateTime CreatedDT { get; set; }

        /// <summary>
        /// Gets or sets user last updated date.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public DateTime UpdatedDT { get; set; }

        /// <summary>
        /// Gets or sets user activation date.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public DateTime ActivationDT { get; set; }

        /// <summary>
        /// Gets or sets the last error message.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string GatewayErrorMessage { get; set; }

        /// <summary>
        /// Gets or sets Alarm system status - Enabled / Disabled.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsAlarmSystemEnabled { get; set; }


        [DataMember(EmitDefaultValue = false)]
        public string GeneratorIpAddress { get; set; }

        /// <summary>
        /// This is the region of the gatweays, for ex: Israel, China.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string RegionCode { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string RegionUrl { get; set; }

        /// <summary>
        /// This is the web server url
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string WebServerUrl { get; set; }

        /// <summary>
        /// Each device has unique Teamviewer ID
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string TeamViewerID { get; set; }

        /// <summary>
        /// This is the ip country origin. connected to
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string ConnectedFromCountry { get; set; }

        /// <summary>
        /// This is the url that the Gatweays connected, compare it to the LatestWebServerURLSuffix const value
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsConnectedToLastVersionWebServer
        {
            get
            {
                bool retVal = false;
                if (string.IsNullOrWhiteSpace(WebServerUrl) || WebServerUrl.ToLower().Contains(clsMngStat_AppSettings.LatestWebServerURLSuffix.ToLower()))
                    retVal = true;

                return retVal;
            }
        }

        /// <summary>
        /// Gets the status of HousesScanning - are there is atleast 1 house with IsScanning == true
        /// </summary>
        private bool IsHouseScanActivated
        {
            get
            {
                bool retVal = false;

                if (DicHousesToScan != null && DicHousesToScan.Count > 0)
                    retVal = true;

                return retVal;
            }
        }

        /// <summary>
        /// The List of houses available to scan.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public Dictionary<int, string> DicHousesToScan { get; set; }

        /// <summary>
        /// [Int -> Room Number , [Int -> Language Index , String -> Room Name]]
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public Dictionary<int, Dictionary<int, string>> DicHousesRoomsNames { get; set; }


        ////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
        ////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
        ////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
        ////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
        ////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
        ////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
        // This properties were added only for PigsMode
        /// <summary>
        /// Gets or sets the dealer
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public eDealers Dealer { get; set; }

        /// <summary>
        /// Gets or sets Contact Phone Number
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string ContactPhoneNumber { get; set; }

        /// <summary>
        /// Gets or sets Contact Email Address
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string ContactEmailAddress { get; set; }

        /// <summary>
        /// Gets or sets Contact Address
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string ContactAddress { get; set; }

        /// <summary>
        /// Gets or sets the accouts list.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public ConcurrentDictionary<int, tb_Accounts> DicAccounts { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public ConcurrentDictionary<int, clsFarmUser> DicUsers { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public ConcurrentDictionary<int, ConcurrentDictionary<string, object>> DicUsersComparisonSettings { get; set; }// key 1 -> UserId, values [key -> comparison type, val -> object with the values to compare the 2 houses]

        [DataMember(EmitDefaultValue = false)]
        public clsCollectSettings CollectDataObj { get; set; }
        #endregion

        public int MyProperty { get; set; }
        public clsGatewayData_UserSettings()
        {
            Init();
        }

        public clsGatewayData_UserSettings(string prmGatewayToken, string prmGatewayName)
        {
            Init(prmGatewayToken, prmGatewayName);
        }

        public void Init(string prmGatewayToken = "", string prmGatewayName = "")
        {
            DicAccounts = new ConcurrentDictionary<int, tb_Accounts>();
            DicUsers = new ConcurrentDictionary<int, clsFarmUser>();
            DicUsersComparisonSettings = new ConcurrentDictionary<int, ConcurrentDictionary<string, object>>();
            CollectDataObj = new clsCollectSettings();

            GatewayToken = prmGatewayToken;
            GatewayName = prmGatewayName;
            GatewayAliasName = string.Empty;
            GatewayType = eHouseType.Unknwon;
            ComPort = string.Empty;
            Baudrate = 0;
            IsActivated = false;

            IsAlarmSystemEnabled = clsMngStat_AppSettings.IsAlarmSystemEnabled;

            RegionUrl = clsMngStat_AppSettings.WebServerURL;

            if (DicAccounts != null && DicAccounts.Count > 0)
            {
                GatewayInternetConnection = eGateway_InternetConnection.Connected;
            }
        }

        public void SetDefaultValues()
        {

        }

        public clsGatewayInfo Clone()
        {
            clsGatewayInfo retVal = null;
            UpdateUnifiedGatewayObj(ref retVal);
            return retVal;
        }

        /// <summary>
        /// Copy all the properties to the parameter unified object that represent all the strucures
        /// </summary>
        /// <param name="prmOldDataStructure"></param>
        public void UpdateUnifiedGatewayObj(ref clsGatewayInfo prmOldDataStructure)
        {
            if (prmOldDataStructure == null)
                prmOldDataStructure = new clsGatewayInfo();

            clsHelper_Reflection.CopyProperties(prmOldDataStructure, this);
        }

        public void CopyFromunifiedGatewayData(clsGatewayInfo prmOldDataStructure)
        {
            if (prmOldDataStructure != null)
            {
                this.ActivationDT = prmOldDataStructure.ActivationDT;
                this.Baudrate = prmOldDataStructure.Baudrate;
                this.ComPort = prmOldDataStructure.ComPort;
                this.ConnectedFromCountry = prmOldDataStructure.ConnectedFromCountry;
                this.ContactAddress = prmOldDataStructure.ContactAddress;
                this.ContactEmailAddress = prmOldDataStructure.ContactEmailAddress;
                this.ContactPhoneNumber = prmOldDataStructure.ContactPhoneNumber;
                this.CreatedDT = prmOldDataStructure.CreatedDT;
                this.Dealer = prmOldDataStructure.Dealer;
                this.DicHousesRoomsNames = prmOldDataStructure.DicHousesRoomsNames;
                this.DicHousesToScan = prmOldDataStructure.DicHousesToScan;
                this.GatewayAliasName = prmOldDataStructure.GatewayAliasName;
                this.GatewayErrorMessage = prmOldDataStructure.GatewayErrorMessage;
                this.GatewayName = prmOldDataStructure.GatewayName;
                this.GatewayToken = prmOldDataStructure.GatewayToken;
                this.GatewayType = prmOldDataStructure.GatewayType;
                this.GeneratorIpAddress = prmOldDataStructure.GeneratorIpAddress;
                this.IsActivated = prmOldDataStructure.IsActivated;
                this.IsAlarmSystemEnabled = prmOldDataStructure.IsAlarmSystemEnabled;
                this.IsPushEnabled = prmOldDataStructure.IsPushEnabled;
                this.LstPushUsers = prmOldDataStructure.LstPushUsers;
                this.RegionCode = prmOldDataStructure.RegionCode;
                this.RegionUrl = prmOldDataStructure.RegionUrl;
                this.TeamViewerID = prmOldDataStructure.TeamViewerID;
                this.UpdatedDT = prmOldDataStructure.UpdatedDT;
                this.WebServerUrl = prmOldDataStructure.WebServerUrl;
                this.GatewayInternetConnection = prmOldDataStructure.GatewayInternetConnection;
            }
        }
    }

    /// <summary>
    /// /This object contain the information that returnarable from the Gawey to the server, and can be read by the client.
    /// </summary>
    public class clsGatewayData_Runtime
    {
        [DataMember(EmitDefaultValue = false)]
        public clsAvailableLorviNors AvailableLorviNors { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string WebServerUrl { get; set; }

        /// <summary>
        /// Gets the "IsOwner" flag. in CloudServer - after 10 scans the value here is set to false.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsOwner { get; set; }

        /// <summary>
        /// Gets the "IsScanning" flag status.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsScanning { get; set; }

        /// <summary>
        /// Gets the "IsConnected" status.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsConnected { get; set; }

        /// <summary>
        /// Gets the status of HousesScanning - are there is at least 1 house with IsScanning == true
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsHouseScanActivated { get; set; }

        /// <summary>
        /// Gets the "MaxHousesToScan" value.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public int MaxHousesToScan { get; set; }

        /// <summary>
        /// Gets a value indicating whether "IsAllowInternetManagement" flag. 
        /// GatewayServer version on QA = true, LocalServer versin = false. false - prevent the user from change configuration from the site.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsAllowInternetManagement { get; set; }

        /// <summary>
        /// Gets a value indicating whether the Communication Service running status.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string CommunicationServiceStatusStr { get; set; }

        /// <summary>
        /// Gets a value indicating the total free space in MBs on drive C:.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public long FreeSpaceOnDriveC { get; set; }

        /// <summary>
        /// Gets a value indicating the total free space in MBs on drive D:.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public long FreeSpaceOnDriveD { get; set; }


        public clsGatewayData_Runtime(clsMngIns_GatewayData prmGatewayDataObj)
        {
            Init(prmGatewayDataObj);
        }

        public void Init(clsMngIns_GatewayData prmGatewayDataObj)
        {
            MaxHousesToScan = 0;
        }

        public void SetDefaultValues()
        {
        }

        public void UpdateUnifiedGatewayObj(ref clsGatewayInfo prmOldDataStructure)
        {
            if (prmOldDataStructure == null)
                prmOldDataStructure = new clsGatewayInfo();

            clsHelper_Reflection.CopyProperties(prmOldDataStructure, this);
            prmOldDataStructure.IsConnected = prmOldDataStructure.GatewayInternetConnection == eGateway_InternetConnection.Connected ? true : false;
        }

        public void CopyFromunifiedGatewayData(clsGatewayInfo prmOldDataStructure)
        {
            this.IsOwner = prmOldDataStructure.IsOwner;
            this.IsScanning = prmOldDataStructure.IsScanning;
            this.IsConnected = prmOldDataStructure.IsConnected;
            this.IsHouseScanActivated = prmOldDataStructure.IsHouseScanActivated;
            this.MaxHousesToScan = prmOldDataStructure.MaxHousesToScan;
            this.IsAllowInternetManagement = prmOldDataStructure.IsAllowInternetManagement;
            this.CommunicationServiceStatusStr = prmOldDataStructure.CommunicationServiceStatusStr;
            this.FreeSpaceOnDriveC = prmOldDataStructure.FreeSpaceOnDriveC;
            this.FreeSpaceOnDriveD = prmOldDataStructure.FreeSpaceOnDriveD;
        }
    }

    public class clsSaveCollectParams
    {
        public bool IsValidateConnection { get; set; }
        public clsCollectSettings SettingsObj { get; set; }
    }
}
