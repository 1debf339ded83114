/*
 * Holds one gateway's data as separate components (user settings, system settings, runtime data
 * and external devices) and merges the first three into one clsGatewayInfo. Init builds fresh
 * components, and JSON text can replace any of them through deserialization. GetGatewayInfo caches
 * the merged object and rebuilds it only when forced or not yet built, so after changing a
 * component callers must call UpdateUnifiedGatewayInfo or pass true to see the change.
 * ConvertFromOldGatewayInfoDataStructure goes the other way, copying a merged object back into the
 * components. The second class is a plain holder that bundles workspaces, site-controller info and
 * gateway info.
 */
using System.Collections.Generic;
using DalraZo.Contract;
using DalraZo.Core.GatawayDB;
using DalraZo.Core.GatewayDB;
using DalraZo.Helpers;
namespace DalraZo.Core
{
    public class clsMngIns_GatewayData
    {
        /// <summary>
        /// Created empty by Init; the deserialization methods below never replace it, so its
        /// entries survive a reload of the components.
        /// </summary>
        public Dictionary<string, string[]> GatewayData_ExternalDevicesData;


        public clsGatewayData_UserSettings GatewayData_UserSettings { get; set; }
        public clsGatewayData_SystemSettings GatewayData_SystemSettings { get; set; }
        public clsGatewayData_Runtime GatewayData_RuntimeData { get; set; }
        public clsGatewayData_ExternalDevices GatewayData_ExternalDevices { get; set; }


        /// <summary>
        /// Cached merged result; it stays null until the first GetGatewayInfo or
        /// UpdateUnifiedGatewayInfo call.
        /// </summary>
        clsGatewayInfo _gatewayInfo { get; set; }

        /// <summary>
        /// Example: the first call with the default false builds the cache, and a later call
        /// returns that same object even if a component has changed since; passing true rebuilds it
        /// first.
        /// </summary>
        public clsGatewayInfo GetGatewayInfo(bool prmForceUnify = false)
        {
            if (prmForceUnify || _gatewayInfo == null)
            {
                UpdateUnifiedGatewayInfo();
            }
            return _gatewayInfo;
        }
        public void UpdateUnifiedGatewayInfo()
        {
            _gatewayInfo = GetUnifiedGatwayData();
        }

        public clsMngIns_GatewayData()
        {
            Init();
        }
        /// <summary>
        /// The serial number is passed as both the token and the name.
        /// </summary>
        public clsMngIns_GatewayData(string prmGatewaySerialNumber)
        {
            Init(prmGatewaySerialNumber, prmGatewaySerialNumber);

        }
        /// <summary>
        /// Replaces every component and discards any earlier ones, but leaves the cached merged
        /// object as it was.
        /// </summary>
        public void Init(string prmGatewayToken = "", string prmGatewayName = "")
        {
            GatewayData_UserSettings = new clsGatewayData_UserSettings(prmGatewayToken,prmGatewayName);



            GatewayData_SystemSettings = new clsGatewayData_SystemSettings();
            // The runtime component receives a reference to this manager, unlike the other
            // components.
            GatewayData_RuntimeData = new clsGatewayData_Runtime(this);
            GatewayData_ExternalDevices = new clsGatewayData_ExternalDevices();

            GatewayData_ExternalDevicesData = new Dictionary<string, string[]>();
        }


        /// <summary>
        /// Starts from null and passes the object by ref, so any component may create or replace
        /// it. Components run in the order user, system, runtime, and each null one is skipped. If
        /// all three are null the result is null. External devices take no part in the merge.
        /// </summary>
        public clsGatewayInfo GetUnifiedGatwayData()
        {
            clsGatewayInfo globClsGatewayInfo = null;
            if (GatewayData_UserSettings != null)
            {
                GatewayData_UserSettings.UpdateUnifiedGatewayObj(ref globClsGatewayInfo);
            }
            if (GatewayData_SystemSettings != null)
            {
                GatewayData_SystemSettings.UpdateUnifiedGatewayObj(ref globClsGatewayInfo);
            }
            if (GatewayData_RuntimeData != null)
            {
                GatewayData_RuntimeData.UpdateUnifiedGatewayObj(ref globClsGatewayInfo);
            }
            return globClsGatewayInfo;
        }

        /// <summary>
        /// Each non-null component copies its own part out of the merged object; null components
        /// are skipped.
        /// </summary>
        public void ConvertFromOldGatewayInfoDataStructure(clsGatewayInfo prmOldDataStructure)
        {
            if (GatewayData_UserSettings != null)
            {
                GatewayData_UserSettings.CopyFromunifiedGatewayData(prmOldDataStructure);
            }
            if (GatewayData_SystemSettings != null)
            {
                GatewayData_SystemSettings.CopyFromunifiedGatewayData(prmOldDataStructure);
            }
            if (GatewayData_RuntimeData != null)
            {
                GatewayData_RuntimeData.CopyFromunifiedGatewayData(prmOldDataStructure);
            }
           
        }





        /// <summary>
        /// For AllComponents the result is true only when all three of user, system and runtime are
        /// null. External devices are never checked, and any other enum value returns false.
        /// </summary>
        public bool ChkIsNullComponent(Enums.eGatewayDBComponents prmGatewayDBComponent)
        {
            bool ret = false;
            switch (prmGatewayDBComponent)
            {
                case Enums.eGatewayDBComponents.GatewayDBComponent_UserSettings:
                    if (GatewayData_UserSettings == null)
                    {
                        ret = true;
                    }

                    break;
                case Enums.eGatewayDBComponents.GatewayDBComponent_SystemSettings:
                    if (GatewayData_SystemSettings == null)
                    {
                        ret = true;
                    }

                    break;


                case Enums.eGatewayDBComponents.GatewayDBComponent_RuntimeData:
                    if (GatewayData_RuntimeData == null)
                    {
                        ret = true;
                    }

                    break;

                case Enums.eGatewayDBComponents.AllComponents:

                    if (GatewayData_UserSettings == null && GatewayData_SystemSettings == null && GatewayData_RuntimeData == null)
                    {
                        ret = true;
                    }
                    break;


            }
            return ret;
        }

        /// <summary>
        /// There are no null checks, so the chosen components must exist, or the call throws
        /// NullReferenceException; ChkIsNullComponent can be used to test first. Any enum value not
        /// listed does nothing.
        /// </summary>
        public void SetDefaultsValues(Enums.eGatewayDBComponents prmGatewayDBComponent)
        {
            switch (prmGatewayDBComponent)
            {
                case Enums.eGatewayDBComponents.GatewayDBComponent_UserSettings:
                    GatewayData_UserSettings.SetDefaultValues();
                    break;
                case Enums.eGatewayDBComponents.GatewayDBComponent_SystemSettings:
                    GatewayData_SystemSettings.SetDefaultValues();
                    break;

                case Enums.eGatewayDBComponents.GatewayDBComponent_RuntimeData:
                    GatewayData_RuntimeData.SetDefaultValues();
                    break;
                case Enums.eGatewayDBComponents.AllComponents:
                    GatewayData_UserSettings.SetDefaultValues();
                    GatewayData_SystemSettings.SetDefaultValues();
                    GatewayData_RuntimeData.SetDefaultValues();
                    break;

            }
        }

        /// <summary>
        /// Returns null both for a missing component and for AllComponents, external devices or any
        /// other unlisted value. Callers must cast the result to the component type.
        /// </summary>
        public object GetComponentObject(Enums.eGatewayDBComponents prmGatewayDBComponent)
        {
            object ret = null;
            switch (prmGatewayDBComponent)
            {
                case Enums.eGatewayDBComponents.GatewayDBComponent_UserSettings:
                    if (this.GatewayData_UserSettings != null)
                    {
                        ret = this.GatewayData_UserSettings;
                    }
                    break;
                case Enums.eGatewayDBComponents.GatewayDBComponent_SystemSettings:
                    if (this.GatewayData_SystemSettings != null)
                    {
                        ret = this.GatewayData_SystemSettings;
                    }

                    break;
                case Enums.eGatewayDBComponents.GatewayDBComponent_RuntimeData:
                    if (this.GatewayData_RuntimeData != null)
                    {
                        ret = this.GatewayData_RuntimeData;
                    }
                   
                    break;

            }
            return ret;
        }


        /// <summary>
        /// The same JSON text is deserialized three times, once per component type, so a single
        /// combined document feeds all three. External devices and the dictionary are left as they
        /// were.
        /// </summary>
        public void ReadAllComponentsFiles(string prmOldDecryptedText)
        {
            GatewayData_UserSettings = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsGatewayData_UserSettings>(prmOldDecryptedText);
            GatewayData_SystemSettings = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsGatewayData_SystemSettings>(prmOldDecryptedText);
            GatewayData_RuntimeData = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsGatewayData_Runtime>(prmOldDecryptedText);
        }

        /// <summary>
        /// Replaces only the chosen component with the deserialized object; AllComponents and
        /// unlisted values change nothing.
        /// </summary>
        public void ConvertDataFileJsonStringToObject(string prmDecryptedText, Enums.eGatewayDBComponents prmGatewayDBComponent)
        {
            switch (prmGatewayDBComponent)
            {
                case Enums.eGatewayDBComponents.GatewayDBComponent_UserSettings:
                    GatewayData_UserSettings = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsGatewayData_UserSettings>(prmDecryptedText);
                    // Guards against a null result or a missing CollectDataObj before
                    // CheckDefaults runs on the freshly loaded user settings.
                    if (GatewayData_UserSettings != null && GatewayData_UserSettings.CollectDataObj != null)
                    {
                        GatewayData_UserSettings.CollectDataObj.CheckDefaults();
                    }

                    break;


                case Enums.eGatewayDBComponents.GatewayDBComponent_SystemSettings:
                    GatewayData_SystemSettings = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsGatewayData_SystemSettings>(prmDecryptedText);
                    break;

                case Enums.eGatewayDBComponents.GatewayDBComponent_RuntimeData:
                    GatewayData_RuntimeData = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsGatewayData_Runtime>(prmDecryptedText);
                    break;

                case Enums.eGatewayDBComponents.GatewayDBComponent_ExternalDevices:
                    GatewayData_ExternalDevices = clsHelperMngStat_Serialization.JsonDeserializeNewton<clsGatewayData_ExternalDevices>(prmDecryptedText);
                    break;

    


            }
        }

    }

    /// <summary>
    /// Plain data holder with no logic; its properties start as null until they are assigned.
    /// </summary>
    public class clsMngIns_GatewayInitData
    {

        public List<clsMngIns_HouseWorkSpace> LstHouseWorkSpace { get; set; }

        public clsSiteControllersInfoResponse SiteControllersInfoResponse { get; set; }

        public clsGatewayInfo GatewayInfo { get; set; }


        public clsMngIns_GatewayInitData()
        {
        }
    }

}
