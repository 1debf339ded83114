/*
 * Account record holding its sub-accounts and registered gateways, three access type IDs, a
 * derived access type enum and an admin flag. Clone copies the whole sub-account tree.
 */
using System.Collections.Generic;
using DalraZo.Contract.VelvonoUsers.Enums;

namespace DalraZo.Core.VelvonoUsers.ServiceContract
{
    public class tb_Accounts
    {
        public tb_Accounts Clone()
        {
            // MemberwiseClone copies values and references, then both lists are replaced so the
            // copy does not share them. Sub-accounts are cloned recursively, and gateways through
            // tb_RegisteredGateways.Clone, which is itself a member-wise copy. A null list throws
            // here; the constructor starts both lists empty.
            var newObj = this.MemberwiseClone() as tb_Accounts;
            
            newObj.LstSubAccounts = new List<tb_Accounts>();
            foreach (var item in LstSubAccounts)
            {
                var newSubAccount = item.Clone();
                newObj.LstSubAccounts.Add(newSubAccount);
            }

            newObj.LstGateways = new List<tb_RegisteredGateways>();
            foreach (var item in LstGateways)
            {
                var newgateway = item.Clone();
                newObj.LstGateways.Add(newgateway);
            }

            return newObj;
        }

        public int AccountID { get; set; }
        public string AccountName { get; set; }
        public int? CreatedUserID { get; set; }
        public int? OwnerUserID { get; set; }
        public System.DateTime? CreatedDT { get; set; }
        public string AccountPassword { get; set; }
        public string Comments { get; set; }
        public List<tb_Accounts> LstSubAccounts { get; set; }
        public List<tb_RegisteredGateways> LstGateways { get; set; }
        public int AccessTypeID_hierarchy { get; set; }
        public int AccessTypeID_User { get; set; }
        public int AccessTypeID { get; set; }
        /// <summary>
        /// A plain cast: an ID with no matching enum member still comes through as that number.
        /// </summary>
        public eAccessType AccessType { get { return (eAccessType)AccessTypeID; } }
        public bool IsAdmin
        {
            get
            {
                bool ret = false;
                // Only AccessTypeID is checked, not AccessTypeID_hierarchy or AccessTypeID_User. A
                // value of 1 gives true; any other value gives false.
                if (AccessTypeID == 1)
                {
                    ret = true;
                }
                return ret;
            }
        }
        public string OwnerName { get; set; }
        public bool IsActive { get; set; }

        public tb_Accounts()
        {
            LstSubAccounts = new List<tb_Accounts>();
            LstGateways = new List<tb_RegisteredGateways>();
        }
    }
}
