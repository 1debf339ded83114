/*
 * Holds one gateway's identity, versions, serial-link settings, status flags, accounts, push
 * users, region and web-server URLs, house-scan maps, dealer contact details and drive free space
 * as a data contract. Only members marked DataMember are serialized, and EmitDefaultValue = false
 * leaves out null, false, zero and default-date values, so a reader sees those as missing. Two
 * read-only members are computed: one lazily initializes a shared static network state handler
 * from this instance's cellular flag, the other checks WebServerUrl against an application
 * setting. Clone makes a shallow copy, and two methods move values between this object and a
 * user-settings object by reflection.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Helpers.Reflactions;
using System.Runtime.Serialization;
using DalraZo.Contract.Enums;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using Velvono.Interfaces.Models;
using DalraZo.Helpers;
using DalraZo.Core.BaseClasses;
using DalraZo.Helpers.Enums;
using DalraZo.Contract;
using DalraZo.Core.Collect;


namespace DalraZo.Core
{
    /// <summary>
    /// GatewayInfoStatus
    /// </summary>
    [DataContract]
    public class clsGatewayInfo
    {
        #region Static
        #endregion

        #region Properties

        /// <summary>
        /// Has no DataMember attribute, so it is never serialized and travels only with the
        /// in-memory object.
        /// </summary>
        public clsMngIns_WebDB WebDBInstanceObj { get; set; }

        #region Data Members

        #region Specific

        /// <summary>
        /// Every member with EmitDefaultValue = false is omitted when it holds its default, for
        /// example a null string, a false flag or a zero Baudrate.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string GatewayToken { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string GatewayName { get; set; }
        
        [DataMember(EmitDefaultValue = false)]
        public string GatewayAliasName { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public eHouseType GatewayType { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string GatewayVersion { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string RNBLVersion { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string UPDVersion { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public int Baudrate { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string ComPort { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsActivated { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsOwner { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsScanning { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsConnected { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsHouseScanActivated { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public int MaxHousesToScan { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsAllowInternetManagement { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsDisableWebCommunicationOnCellularMode { get; set; }

        private bool isWebCommunicationDisabled;

        /// <summary>
        /// Not a DataMember and has no setter, so it is never serialized and is always read from
        /// the shared static handler, not from this instance.
        /// </summary>
        public bool IsWebCommunicationDisabled
        {
            get
            {
                // The handler is static and shared: after it reports IsInitialized, later reads
                // skip Init, so another instance with a different
                // IsDisableWebCommunicationOnCellularMode does not change the result.
                if (!clsMngStat_NetworkStateHandler.IsInitialized)
                {
                    clsMngStat_NetworkStateHandler.Init(IsDisableWebCommunicationOnCellularMode);
                }


                return clsMngStat_NetworkStateHandler.IsDisableWebCommunication;
            }
        }

        [DataMember(EmitDefaultValue = false)]
        public eGateway_InternetConnection GatewayInternetConnection { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public List<tb_Accounts> LstAccounts { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsPushEnabled { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public List<clsPushUser> LstPushUsers { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public DateTime CreatedDT { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public DateTime UpdatedDT { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public DateTime ActivationDT { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string GatewayErrorMessage { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public bool IsAlarmSystemEnabled { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string GeneratorIpAddress { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string RegionCode { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string RegionUrl { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string WebServerUrl { get; set; }

        [DataMember(EmitDefaultValue = false)]
		public string TeamViewerID { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string ConnectedFromCountry { get; set; }

        /// <summary>
        /// The empty private setter lets the serializer assign the member on deserialization but
        /// discards the value, so the result always comes from WebServerUrl.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public bool IsConnectedToLastVersionWebServer 
        {
            get 
            {
                bool res = true;

                // A null or whitespace URL counts as current and returns true; otherwise the check
                // ignores case, so a URL "ABC/V2" with suffix "v2" gives true and a URL "ABC/v1"
                // gives false.
                if (!String.IsNullOrWhiteSpace(WebServerUrl) && !WebServerUrl.ToLower().Contains(clsMngStat_AppSettings.LatestWebServerURLSuffix.ToLower()))
                {
                    res = false;
                }

                return res;
            }
            private set { }
        }

        [DataMember(EmitDefaultValue = false)]
        public Dictionary<int, string> DicHousesToScan { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public Dictionary<int, Dictionary<int, string>> DicHousesRoomsNames { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public eDealers Dealer { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string ContactPhoneNumber { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string ContactEmailAddress { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string ContactAddress { get; set; }
        #endregion        
        
        #endregion        
        #endregion        
        #region C'tor

        public clsGatewayInfo()
        {
        }
        #endregion
        
        #region Methods
                
        /// <summary>
        /// MemberwiseClone copies references, so the clone and the original share the same lists,
        /// dictionaries and WebDBInstanceObj.
        /// </summary>
        public clsGatewayInfo Clone()
        {
            return this.MemberwiseClone() as clsGatewayInfo;
        }

        /// <summary>
        /// Passes the settings object first and this second, the reverse of CopyFromUserSettings,
        /// so the two methods copy in opposite directions; a null argument leaves both objects
        /// unchanged.
        /// </summary>
        public void UpdateUserSettings(clsGatewayData_UserSettings prmUserSettings)
        {
            if (prmUserSettings != null)
            {
                clsHelper_Reflection.CopyProperties(prmUserSettings, this);
            }
        }

        public void CopyFromUserSettings(clsGatewayData_UserSettings prmUserSettings)
        {
            if (prmUserSettings != null)
            {
                clsHelper_Reflection.CopyProperties(this, prmUserSettings);
            }
        }

        #endregion

        #region Service methods
        #endregion

        #region Data Helpers

        /// <summary>
        /// Nested in this class; CommunicationServiceStatusStr is declared as a string, not as this
        /// enum type.
        /// </summary>
        public enum eCommunicationServiceStatus
        {
            Unknuwn,
            Not_Configured,
            Configured_NotRunning,
            Running
        }


        [DataMember(EmitDefaultValue = false)]
        public string CommunicationServiceStatusStr { get; set; }

        /// <summary>
        /// A value of 0 is left out of serialized output because EmitDefaultValue is false.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public long FreeSpaceOnDriveC { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public long FreeSpaceOnDriveD { get; set; }

        #endregion

    }
}
