/*
 * Holds the gateway's system settings (gateway, RNBL and UPD versions plus license info) and moves
 * them to and from a clsGatewayInfo. UpdateUnifiedGatewayObj hands both objects to a
 * reflection-based property copy, while CopyFromunifiedGatewayData reads the three version strings
 * back one by one. clsUnifiedGatewayData groups the gateway info, accounts, users, alarm and
 * collect settings, comparison settings, available LorviNor entries and license info into one
 * object. It creates none of its members.
 */
using System.Runtime.Serialization;
using DalraZo.Helpers.Reflactions;

namespace DalraZo.Core.GatawayDB
{
    public class clsGatewayData_SystemSettings
    {
        [DataMember(EmitDefaultValue = false)]
        public string GatewayVersion { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string RNBLVersion { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string UPDVersion { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public clsLicenseInfo LicenseInfo { get; set; }

        public clsGatewayData_SystemSettings()
        {
            Init();
        }

        public void Init()
        {
            // Only GatewayVersion gets a value here; RNBLVersion, UPDVersion and LicenseInfo stay
            // null.
            GatewayVersion = string.Empty;
        }

        public void SetDefaultValues()
        {
        }

        /// <param name="prmOldDataStructure"></param>
        public void UpdateUnifiedGatewayObj(ref clsGatewayInfo prmOldDataStructure )
        {
            // The argument is passed by ref, so a null from the caller is replaced with a new
            // clsGatewayInfo that the caller's variable then holds.
            if (prmOldDataStructure == null)
            {
                prmOldDataStructure = new clsGatewayInfo();
            }

            clsHelper_Reflection.CopyProperties(prmOldDataStructure, this);
        }

        /// <param name="prmOldDataStructure"></param>
        public void CopyFromunifiedGatewayData(clsGatewayInfo prmOldDataStructure)
        {
            // The argument is not passed by ref, so a null is replaced only locally: the versions
            // come from a fresh clsGatewayInfo and the caller sees no new object. LicenseInfo is
            // not copied by this method.
            if (prmOldDataStructure == null)
            {
                prmOldDataStructure = new clsGatewayInfo();
            }

            GatewayVersion = prmOldDataStructure.GatewayVersion;
            RNBLVersion = prmOldDataStructure.RNBLVersion;
            UPDVersion = prmOldDataStructure.UPDVersion;
        }
    }

    public class clsUnifiedGatewayData
    {
        public clsGatewayInfo GatewayInfo { get; set; }

        public System.Collections.Concurrent.ConcurrentDictionary<int, VelvonoUsers.ServiceContract.tb_Accounts> DicAccounts { get; set; }

        public System.Collections.Concurrent.ConcurrentDictionary<int, clsFarmUser> DicUsers { get; set; }

        public clsAlarmSettings AlarmSettingsObj { get; set; }

        public Collect.clsCollectSettings CollectDataObj { get; set; }

        public System.Collections.Concurrent.ConcurrentDictionary<int, System.Collections.Concurrent.ConcurrentDictionary<string, object>> DicUsersComparisonSettings { get; set; }

        public global::LorviNor.Contract.clsAvailableLorviNors AvailableLorviNors { get; set; }

        public clsLicenseInfo LicenseInfo { get; set; }
    }
}
