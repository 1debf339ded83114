/*
 * Holds one farm user's profile and session state, and keeps the user sessions in the ASP.NET
 * runtime cache, keyed by the user token. Instances are built from a database row or empty, and
 * both constructors end by rebuilding the map of localized unit signs from the user's language and
 * unit settings. SetUserSession either merges a fresh login into the instance already cached under
 * the same token or inserts a new cache entry. GetLoggedInUser finds that entry through the
 * request's "userToken" header. When an entry leaves the cache, the removal callback drops the
 * matching session record and raises OnUserSessionEnd only on expiry.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DalraZo.Helpers;
using System.Runtime.Serialization;
using System.Reflection;
using System.Security.AccessControl;
using Velvono.Interfaces.Models;
using System.Runtime.Remoting.Contexts;
using System.Web;
using System.Web.Caching;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Helpers.Enums;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.Helpers.Reflactions;
using DalraZo.Core.VelvonoUsers.ServiceContract;


namespace DalraZo.Core
{
	[DataContract]
	public class clsFarmUser
	{
        /// <summary>
        /// Handlers receive the cache key, which is the token of the user whose session ended.
        /// </summary>
        public delegate void OnUserSessionEndEventHandler(string prmUserToken);

        #region Static

        /// <summary>
        /// Shared by all instances; UpdateUintsSigns leaves DicUintsSigns empty while this is null.
        /// </summary>
        public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; set; }

        /// <summary>
        /// Raised from UserSessionRemoveCallback only when a cache entry expires, not when Logout
        /// or other code removes it.
        /// </summary>
        public static event OnUserSessionEndEventHandler OnUserSessionEnd;
        /// <summary>
        /// Held in a static field so that every cache insert in SetUserSession passes the same
        /// callback.
        /// </summary>
        static CacheItemRemovedCallback onUserSessionRemove = new CacheItemRemovedCallback(UserSessionRemoveCallback);
        #endregion  

        #region Properties
        #region Data Members

        [DataMember]
		public int ID { get; set; }

        [DataMember]
        public string UserName { get; set; }

        [DataMember]
        public string DisplayName { get; set; }

        [DataMember]
		public string UserToken { get; set; }

        [DataMember]
        public bool IsFarmAdmin { get; set; }

        [DataMember]
        public bool IsActive { get; set; }

        [DataMember]
        public DateTime LastLoginDT { get; set; }

        [DataMember]
        public DateTime LastAccessDT { get; set; }

		[DataMember]
        public string GatewayName { get; set; }

        [DataMember]
        public int ClientLanguageIndex { get; set; }

        [DataMember]
        public string Language { get; set; }

        [DataMember]
        public string PhoneNumber { get; set; }

        [DataMember]
        public string EmailAddress { get; set; }

        [DataMember]
        public bool IsMarkedForRemove { get; set; }		

        /// <summary>
        /// The three password members are left out of serialized output while they are null,
        /// because EmitDefaultValue is false.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string CurrentPassword { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string Password { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public string ConfirmPassword { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public clsMngIns_UnitConverterSettings UnitConverterSettings { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public Dictionary<string, string> DicUintsSigns { get; set; } // PropertyNameStr - Sign

        /// <summary>
        /// Has no DataMember attribute, so the data contract serializer leaves it out, and
        /// SetUserSession never overwrites it on an existing session.
        /// </summary>
        public Dictionary<string, clsFarmConnection> DicFarmsConnections { get; set; } // Key - GatewayName

        [DataMember]
        public bool IsConnectedGatewayAdmin { get; set; } = true;

        [DataMember]
        public bool IsFeedStandByActive { get; set; }
        [DataMember]
        public int FeedStandByIntervalInMinutes { get; set; }

        [DataMember]
        public List<tb_PendingInvitations> LstPendingInvitations { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public DateTime CreatedDT { get; set; }

        [DataMember(EmitDefaultValue = false)]
        public DateTime UpdatedDT { get; set; }

        [DataMember]
        public List<clsContact> LstContacts { get; set; }
      
        #endregion
        #endregion

        #region C'tor
        /// <summary>
        /// Calls init before UpdateUintsSigns because that method clears DicUintsSigns and reads
        /// UnitConverterSettings; with no language set, Language becomes "ENGLISH".
        /// </summary>
        public clsFarmUser()
        {
            init();
            UpdateUintsSigns();
        }
        /// <summary>
        /// Copies only the columns the row's table actually has, so partial query results are
        /// accepted. A null row leaves every property at its default value and only runs init and
        /// UpdateUintsSigns. The password is read only when prmGetPassword is true.
        /// </summary>
        public clsFarmUser(DataRow prmUserDataRow, bool prmGetPassword = false)
        {
            init();

            if (prmUserDataRow != null)
            {
                if (prmUserDataRow.Table.Columns.Contains("ID"))
                {
                    ID = clsHelperMngStat_Convert.ChkNullInt(prmUserDataRow["ID"]);
                }

                if (prmUserDataRow.Table.Columns.Contains("UserName"))
                {
                    UserName = clsHelperMngStat_Convert.ChkNullStr(prmUserDataRow["UserName"]);
                }

                if (prmUserDataRow.Table.Columns.Contains("Username"))
                {
                    UserName = clsHelperMngStat_Convert.ChkNullStr(prmUserDataRow["Username"]);
                }

                if (prmUserDataRow.Table.Columns.Contains("DisplayName"))
                {
                    DisplayName = clsHelperMngStat_Convert.ChkNullStr(prmUserDataRow["DisplayName"]);
                }
                // A missing or empty display name falls back to the user name, which may itself be
                // empty.
                if (String.IsNullOrEmpty(DisplayName))
                {
                    DisplayName = UserName;
                }

                if (prmUserDataRow.Table.Columns.Contains("IsActive"))
                {
                    // Treats the text "1" as active as well as anything the boolean converter
                    // accepts, so both numeric and bit columns work.
                    IsActive = prmUserDataRow["IsActive"].ToString() == "1" || clsHelperMngStat_Convert.ChkNullBool(prmUserDataRow["IsActive"]);
                }

                if (prmUserDataRow.Table.Columns.Contains("IsFarmAdmin"))
                {
                    IsFarmAdmin = clsHelperMngStat_Convert.ChkNullBool(prmUserDataRow["IsFarmAdmin"]);
                }

                if (prmUserDataRow.Table.Columns.Contains("LastLoginDT"))
                {
                    LastLoginDT = clsHelperMngStat_Convert.ChkNullDate(prmUserDataRow["LastLoginDT"]);
                }

                if (prmUserDataRow.Table.Columns.Contains("DefaultLanguage"))
                {
                    Language = clsHelperMngStat_Convert.ChkNullStr(prmUserDataRow["DefaultLanguage"]);
                }

                if (prmUserDataRow.Table.Columns.Contains("Language"))
                {
                    Language = clsHelperMngStat_Convert.ChkNullStr(prmUserDataRow["Language"]);  
                }

                if (prmUserDataRow.Table.Columns.Contains("PhoneNumber"))
                {
                    PhoneNumber = clsHelperMngStat_Convert.ChkNullStr(prmUserDataRow["PhoneNumber"]);
                }

                if (prmUserDataRow.Table.Columns.Contains("Email"))
                {
                    EmailAddress = clsHelperMngStat_Convert.ChkNullStr(prmUserDataRow["Email"]);
                }
                                
                if (prmUserDataRow.Table.Columns.Contains("IsFeedStandByActive"))
                {
                    // A blank value in this column sets the flag to true rather than letting the
                    // converter decide.
                    if (String.IsNullOrWhiteSpace(prmUserDataRow["IsFeedStandByActive"].ToString()))
                    {
                        IsFeedStandByActive = true;
                    }
                    else
                    {
                        IsFeedStandByActive = clsHelperMngStat_Convert.ChkNullBool(prmUserDataRow["IsFeedStandByActive"]);
                    }
                }

                if (prmUserDataRow.Table.Columns.Contains("FeedStandByIntervalInMinutes"))
                {
                    FeedStandByIntervalInMinutes = clsHelperMngStat_Convert.ChkNullInt(prmUserDataRow["FeedStandByIntervalInMinutes"]);
                }
                // Zero, whether it was stored or the column is absent, becomes a 5-minute
                // interval.
                if (FeedStandByIntervalInMinutes == 0)
                {
                    FeedStandByIntervalInMinutes = 5;
                }
                if (IsFeedStandByActive)
                {
                    IsFeedStandByActive = false;
                }
                if (prmGetPassword && prmUserDataRow.Table.Columns.Contains("Password"))
                {
                    Password = clsHelperMngStat_Convert.ChkNullStr(prmUserDataRow["Password"]);
                }
                // Runs only for a non-null row, because of the enclosing check; init has already
                // created UnitConverterSettings, so it is never null here.
                UnitConverterSettings.SetUnits(prmUserDataRow);
            }
            // Must run after Language and the unit settings are loaded, since the signs are looked
            // up with both.
            UpdateUintsSigns();
        }
        #endregion
          
        /// <summary>
        /// Creates the collections and unit settings so that later code can add to them without
        /// null checks.
        /// </summary>
        private void init()
        {
            DicFarmsConnections = new Dictionary<string, DalraZo.Contract.clsFarmConnection>();
            UnitConverterSettings = new clsMngIns_UnitConverterSettings();
            DicUintsSigns = new Dictionary<string, string>();
            LstContacts = new List<clsContact>();
        }
        
        #region Statics

        #region SetUserSession
        /// <summary>
        /// Returns null for a null user. If the cache already holds an entry under the same token,
        /// every non-null property of prmUser is copied onto that cached object, except the names
        /// in the exclusion set, and the cached object is returned, so callers must use the return
        /// value. Value-type properties are boxed and so are never null, which means they always
        /// overwrite. For example, with a cached DisplayName of "A" and an incoming one of null,
        /// "A" is kept, while an incoming IsActive of false replaces true.
        /// </summary>
        public static clsFarmUser SetUserSession(clsFarmUser prmUser)
        {
            clsFarmUser res = prmUser;

            if (prmUser == null)
            {
                return null;
            }

            // The access time is stamped before the merge, so the merge copies it onto the cached
            // user as well.
            prmUser.LastAccessDT = DateTime.Now;
            if (HttpRuntime.Cache != null)
            {
                if (HttpRuntime.Cache[prmUser.UserToken] != null)
                {
                    var existingUser = (HttpRuntime.Cache[prmUser.UserToken] as clsFarmUser);
                    var prmObject = prmUser;

                    HashSet<string> hs = new HashSet<string>()
                    {
                        "DicFarmsConnections",
                        "LstAlarmNotificationWeekDays",
                        "LstAlarmNotificationTypes",
                        "DicDealers",
                        "IsSupportUser"
                    };
                    foreach (PropertyInfo pi in typeof(clsFarmUser).GetProperties())
                    {
                        object o = pi.GetValue(prmObject, null);

                        if (o != null && !hs.Contains(pi.Name))
                        {
                            pi.SetValue(existingUser, o, null);
                        }
                    }

                    res = existingUser;                  
                }
                else
                {
                    // A cached session has no absolute expiry. Only in the PIH3 runtime mode does
                    // it get a sliding timeout, taken from UserSessionTimeoutInMinutes; in any
                    // other mode it stays until it is removed.
                    TimeSpan tsIn = System.Web.Caching.Cache.NoSlidingExpiration;
                    if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.PIH3)
                    {
                        tsIn = TimeSpan.FromMinutes(clsMngStat_AppSettings.UserSessionTimeoutInMinutes);
                    }
                    // NotRemovable stops the cache from dropping the entry under memory pressure,
                    // so it ends only by timeout or an explicit Remove.
                    HttpRuntime.Cache.Insert(prmUser.UserToken, prmUser, null, System.Web.Caching.Cache.NoAbsoluteExpiration, tsIn, CacheItemPriority.NotRemovable, onUserSessionRemove);
                }
            }
            return res;
        }
        #endregion
        #region Logout
        /// <summary>
        /// Removing the entry fires UserSessionRemoveCallback with the Removed reason, so the
        /// session record is dropped but OnUserSessionEnd is not raised.
        /// </summary>
        public static void Logout(string prmUserToken)
        {
            if (HttpRuntime.Cache != null)
            {
                if (HttpRuntime.Cache[prmUserToken] != null)
                {
                    HttpRuntime.Cache.Remove(prmUserToken);
                }
            }
        }
        #endregion
        #region GetLoggedInUser
        /// <summary>
        /// Returns null when there is no HTTP context, the header is missing or blank, or no cached
        /// entry for the token is a clsFarmUser.
        /// </summary>
        public static clsFarmUser GetLoggedInUser()
        {
            clsFarmUser userObj = null;
            if (HttpRuntime.Cache != null && HttpContext.Current != null && HttpContext.Current.Request != null && HttpContext.Current.Request.Headers != null)
            {
                string userToken = HttpContext.Current.Request.Headers["userToken"];
                if (!String.IsNullOrWhiteSpace(userToken))
                {
                    userObj = HttpRuntime.Cache[userToken] as clsFarmUser;
                }
            }
            return userObj;
        }
        #endregion

        #region UserSessionRemoveCallback
        /// <summary>
        /// Runs on every removal, whatever the reason, so the session list stays in step with the
        /// cache.
        /// </summary>
        private static void UserSessionRemoveCallback(string prmKey, object prmValue, CacheItemRemovedReason prmReason)
        {
            clsMngStat_UsersSessions.RemoveUserSession(prmKey, false);
            if (prmReason == CacheItemRemovedReason.Expired && OnUserSessionEnd != null)
            {
                OnUserSessionEnd.Invoke(prmKey);
            }
        }

        #endregion

        #endregion

        #region Methods
        /// <summary>
        /// Rebuilds the sign map from scratch each time, so calling it more than once does not
        /// cause duplicate-key errors. Each lookup key is made from a unit category, the selected
        /// unit and "_Sign"; for example, a TemperatureUnit value X gives "AP_TempUnits_X_Sign". A
        /// missing key simply leaves that unit type out of the map.
        /// </summary>
        public void UpdateUintsSigns()
        {
            DicUintsSigns.Clear();

            // The language is stored upper-case, with "ENGLISH" as the default, even when no
            // language manager is available.
            if (String.IsNullOrWhiteSpace(Language))
            {
                Language = "ENGLISH";
            }
            else
            {
                Language = Language.ToUpper();
            }

            if (UnitConverterSettings != null && MultiLanguageManagerObj != null)
            {
                Dictionary<string, string> dicLanguage = MultiLanguageManagerObj.GetAllLanguageValues(Language);
                string propertyName = "AP_TempUnits_" + UnitConverterSettings.TemperatureUnit + "_Sign";
                if (dicLanguage.ContainsKey(propertyName))
                {
                    DicUintsSigns.Add("UT_Temperature", dicLanguage[propertyName]);
                }

                propertyName = "AP_LengthUnits_" + UnitConverterSettings.LengthUnit + "_Sign";
                if (dicLanguage.ContainsKey(propertyName))
                {
                    DicUintsSigns.Add("UT_Length", dicLanguage[propertyName]);
                    // The same length sign is stored under three unit-type keys.
                    DicUintsSigns.Add("UT_Length_WOC", dicLanguage[propertyName]);            
                    DicUintsSigns.Add("UT_Length_CM", dicLanguage[propertyName]);     
                }

                propertyName = "AP_WeightUnits_" + UnitConverterSettings.WeightUnit + "_Sign";
                if (dicLanguage.ContainsKey(propertyName))
                {
                    DicUintsSigns.Add("UT_Weight", dicLanguage[propertyName]);
                }

                propertyName = "AP_PressureUnits_" + UnitConverterSettings.PressureUnit + "_Sign";
                if (dicLanguage.ContainsKey(propertyName))
                {
                    DicUintsSigns.Add("UT_Pressure", dicLanguage[propertyName]);
                }

                propertyName = "AP_SpeedUnits_" + UnitConverterSettings.SpeedUnit + "_Sign";
                if (dicLanguage.ContainsKey(propertyName))
                {
                    DicUintsSigns.Add("UT_WindSpeed", dicLanguage[propertyName]);
                }

                propertyName = "AP_CapacityUnits_" + UnitConverterSettings.CapacityUnit + "_Sign";
                if (dicLanguage.ContainsKey(propertyName))
                {
                    DicUintsSigns.Add("UT_Capacity", dicLanguage[propertyName]);
                }
                               
                propertyName = "AP_VolumeFluidUnits_" + UnitConverterSettings.VolumeFluidUnit + "_Sign";
                if (dicLanguage.ContainsKey(propertyName))
                {
                    DicUintsSigns.Add("UT_Volume", string.Empty);
                }

                propertyName = "AP_Percent_Sign";
                if (dicLanguage.ContainsKey(propertyName))
                {
                    DicUintsSigns.Add("UT_Percent", dicLanguage[propertyName]);
                }
            }
        }

        /// <summary>
        /// MemberwiseClone makes a shallow copy: the dictionaries and lists stay shared with the
        /// original, so changing them through the clone changes the original too.
        /// </summary>
        public clsFarmUser Clone()
        {
            return this.MemberwiseClone() as clsFarmUser;
        }

        #endregion
    }
}
