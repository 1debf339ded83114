/*
 * Gathers application state into one object: upgrade progress, device info, version strings, enum
 * maps for product and firmware-upgrade types, settings values and localized display texts. Every
 * property reads static state from clsMngStat_LorviNorAPI, clsMngStat_AppSettings or clsGlobals on
 * each access, so the values depend on clsGlobals.Init having run. LorviNorInfo also refreshes its
 * crash flag from the current device object while no upgrade is running.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ServiceModel;
using System.ServiceModel.Web;
using LorviNor.Contract;
using LorviNor.WebSite.BL;
using LorviNor.Helpers.Services;

namespace LorviNor.WebSite.Services
{
    public class clsJsGlobals_Results
    {
        public clsMngIns_LorviNorProgress CurrentLorviNorProgressObj
        {
            get { return clsMngStat_LorviNorAPI.CurrentLorviNorProgressObj; }
        }

        public clsMngIns_LorviNorInfo LorviNorInfo
        {
            get
            {
                // The crash flag is refreshed only when there is no progress object or no upgrade
                // is running. During an upgrade, the stored value is returned unchanged.
                if (clsMngStat_LorviNorAPI.CurrentLorviNorProgressObj == null ||
                    !clsMngStat_LorviNorAPI.CurrentLorviNorProgressObj.IsUpgradeRunning)
                {
                    if (LorviNor.clsGlobals.CurrentLorviNorObj != null)
                        clsMngStat_LorviNorAPI.LorviNorInfo.IsLastLorviNorCrashed = LorviNor.clsGlobals.CurrentLorviNorObj.IsLastLorviNorCrashed;
                }

                return clsMngStat_LorviNorAPI.LorviNorInfo;
            }
        }

        public string LorviNorVersion
        {
            get
            {
                // Returns an empty string when the current object or its version info is missing.
                string lsLorviNorVersion = "";
                if (LorviNor.clsGlobals.CurrentLorviNorObj != null && LorviNor.clsGlobals.CurrentLorviNorObj.CurrentLorviNorVersionInfoObj != null)
                {
                    lsLorviNorVersion = LorviNor.clsGlobals.CurrentLorviNorObj.CurrentLorviNorVersionInfoObj.Version;
                }
                return lsLorviNorVersion;
            }
        }

        public Dictionary<string, int> eProductType
        {
            get
            {
                // Builds a string-to-int dictionary from the eProductType enum through the helper
                // on every access.
                return Helpers.clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(Contract.Enums.eProductType));
            }
        }

        public Contract.Enums.eProductType ProductType
        {
            get
            {
                return clsMngStat_AppSettings.ProductType;
            }
        }

        public Dictionary<string, int> eFirmwareUpgradeTypes
        {
            get
            {
                return Helpers.clsHelperMngStat_Enum.ConvertToStringIntDictionary(typeof(Contract.Enums.eFirmwareUpgradeTypes));
            }
        }

        public string MainAppUrl
        {
            get
            {
                return clsMngStat_AppSettings.MainAppUrl;
            }
        }

        public Dictionary<string, string> LanguageDisplayValues
        {
            get
            {
                // This default is used when the header is absent or blank, or when it names a
                // language with no loaded content.
                string userLanguage = "ENGLISH";
                // The header is uppercased before the lookup, so a value of "french" matches a
                // "FRENCH" key.
                if (System.Web.HttpContext.Current.Request.Headers != null && !String.IsNullOrWhiteSpace(System.Web.HttpContext.Current.Request.Headers["userLanguage"])
                    && clsGlobals.MultiLanguageManagerObj.DicAllMultiLanguageContent.ContainsKey(System.Web.HttpContext.Current.Request.Headers["userLanguage"].ToUpper()))
                {
                    userLanguage = System.Web.HttpContext.Current.Request.Headers["userLanguage"].ToUpper();
                }

                return clsGlobals.MultiLanguageManagerObj.GetAllLanguageValues(userLanguage);
            }
        }

        public string AppVersion
        {
            get
            {
                // Mirrors the value set by clsGlobals.Init, which can be null if Init never
                // assigned it.
                return clsGlobals.AppVersion;
            }
        }

        public bool IsHideLogosAndRegions
        {
            get { return clsMngStat_AppSettings.IsHideLogosAndRegions; }
        }
    }

}
