/*
 * Represents an account with owner and creation data, a password, access type IDs and lists of
 * sub-accounts and registered gateways; Clone copies the whole tree so the copy's lists can change
 * without touching the source.
 */
using System;
using System.Collections.Generic;
using Velvono.Interfaces.Enums;
namespace RNBLNext.Interface.Models
{
    public class tb_Accounts
    {
        #region Public Methods

        #region Clone
        /// <summary>
        /// MemberwiseClone copies the list references too, so both lists are replaced with new
        /// ones: sub-accounts are cloned recursively and each gateway through its own Clone. Both
        /// lists must be non-null, since foreach over null throws; the constructor sets them empty,
        /// but the setters accept null.
        /// </summary>
        public tb_Accounts Clone()
        {
            tb_Accounts result =  this.MemberwiseClone() as tb_Accounts;
            result.LstSubAccounts = new List<tb_Accounts>();
            foreach (var item in this.LstSubAccounts)
            {
                var itemObj = item.Clone();
                result.LstSubAccounts.Add(itemObj);
            }

            result.LstGateways = new List<tb_RegisteredGateways>();
            foreach (var item in this.LstGateways)
            {
                var itemObj = item.Clone();
                result.LstGateways.Add(itemObj);
            }

            return result;
        }

        #endregion

        #endregion

        #region Public Properties

        public int AccountID { get; set; }
        public string AccountName { get; set; }
        public int? CreatedUserID { get; set; }
        public int? OwnerUserID { get; set; }
        public DateTime? CreatedDT { get; set; }
        public string AccountPassword { get; set; }
        
        public string Comments { get; set; }
        public List<tb_Accounts> LstSubAccounts { get; set; }
        public List<tb_RegisteredGateways> LstGateways { get; set; }


        public int AccessTypeID_hierarchy { get; set; }
        public int AccessTypeID_User { get; set; }
        public int AccessTypeID { get; set; }
        /// <summary>
        /// Casts AccessTypeID straight to the enum, so an ID with no named member comes back as
        /// that number rather than None.
        /// </summary>
        public Velvono.Interfaces.Enums.eAccessType AccessType
        {
            get
            {
                eAccessType result = eAccessType.None;
                result = (eAccessType)AccessTypeID;
                return result;
            }
        }

        /// <summary>
        /// True only when AccessTypeID equals 1; AccessTypeID_hierarchy and AccessTypeID_User are
        /// not consulted.
        /// </summary>
        public bool IsAdmin
        {
            get
            {
                bool result = false;
                if (AccessTypeID == 1)
                    result = true;

                return result;
            }
        }

        public string OwnerName { get; set; }

        #endregion

        #region C'tor

        public tb_Accounts()
        {

            LstSubAccounts = new List<tb_Accounts>();
            LstGateways = new List<tb_RegisteredGateways>();

        }


        #endregion
    }
}
