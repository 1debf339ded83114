/*
 * Extends the Users contract type with admin-list data: connection count, linked accounts and
 * farms, last login, language and unit settings. Read-only properties derive display text and
 * counts from the Accounts list and the Farms dictionary. They return an empty string or zero when
 * either one is null, and they turn the four unit strings into integer IDs.
 */
using System.Collections.Generic;
using System;
using System.Linq;
using DalraZo.Core.VelvonoUsers.ServiceContract;

namespace DalraZo.Core.Admin.AdminUsers
{
    public class clsAdminUserExtend : Users
    {
        public int ActiveConnections { get; set; }
        public List<tb_Accounts> Accounts { get; set; }
        public string AccountsStr
        {
            get
            {
                string vStr = string.Empty;
                if (this.Accounts != null)
                {
                    // Joins each account's ToString() result with ", "; an empty list gives an
                    // empty string, the same as a null list.
                    vStr = string.Join(", ", this.Accounts.ToList());
                }
                return vStr;
            }
        }

        public int NumOfAccounts
        {
            get
            {
                int vCount = 0;
                if (this.Accounts != null)
                {
                    vCount = this.Accounts.Count;
                }
                return vCount;
            }
        }

        public Dictionary<int, tb_RegisteredGateways> Farms { get; set; }

        public string FarmsStr
        {
            get
            {
                string vStr = string.Empty;
                if (this.Farms != null)
                {
                    // Enumerating the dictionary yields KeyValuePair entries, so each item is
                    // written as "[key, value]", with the farm object's ToString as the value.
                    vStr = string.Join(", ", this.Farms.ToList());
                }
                return vStr;
            }
        }
        public int NumOfFarms
        {
            get
            {
                int vCount = 0;
                if (this.Farms != null)
                {
                    vCount = this.Farms.Count;
                }
                return vCount;
            }
        }
        public DateTime? LastLoginDT { get; set; }
        public string Language { get; set; }
        public string TempUnit { get; set; }
        public string LengthUnit { get; set; }
        public string PressureUnit { get; set; }
        public string WindSpeedUnity { get; set; }
        /// <summary>
        /// A null or empty TempUnit gives 0; otherwise Int32.Parse runs, so "2" gives 2 and a
        /// non-numeric or out-of-range string throws instead of returning.
        /// </summary>
        public int TempUnitID
        {
            get
            {
                int vID = 0;
                if (!string.IsNullOrEmpty(this.TempUnit))
                {
                    vID = Int32.Parse(this.TempUnit);
                }
                return vID;
            }
        }
        /// <summary>
        /// Same null, empty and parsing rule as TempUnitID, applied to LengthUnit.
        /// </summary>
        public int LengthUnitID
        {
            get
            {
                int vID = 0;
                if (!string.IsNullOrEmpty(this.LengthUnit))
                {
                    vID = Int32.Parse(this.LengthUnit);
                }
                return vID;
            }
        }
        /// <summary>
        /// Same rule as TempUnitID, applied to PressureUnit.
        /// </summary>
        public int PressureUnitID
        {
            get
            {
                int vID = 0;
                if (!string.IsNullOrEmpty(this.PressureUnit))
                {
                    vID = Int32.Parse(this.PressureUnit);
                }
                return vID;
            }
        }
        /// <summary>
        /// Same rule as TempUnitID, read from WindSpeedUnity.
        /// </summary>
        public int WindSpeedUnitID
        {
            get
            {
                int vID = 0;
                if (!string.IsNullOrEmpty(this.WindSpeedUnity))
                {
                    vID = Int32.Parse(this.WindSpeedUnity);
                }
                return vID;
            }
        }
    }
}
