/*
 * Holds one pending invitation of an email address to an account, with its access type, active
 * flag, send data and response state. ActivationResponseType casts the stored ID on every read, so
 * an ID with no named member passes through as its number.
 */
using Velvono.Interfaces.Enums;
using System;

namespace RNBLNext.Interface.Models
{
    public class tb_PendingInvitations
    {
        #region Public Properties

        public int ID { get; set; }
        public int AccountID { get; set; }
        public int? CreatedUserID { get; set; }
        public DateTime? CreatedDT { get; set; }
        public string UserEmailAddress { get; set; }
        public int AccessTypeID { get; set; }
        public string Comments { get; set; }
        public bool IsActive { get; set; }
        public int ActivationResponseTypeID { get; set; }
        public DateTime? ActivationResponseTypeDT { get; set; }

        public string UserDisplayName { get; set; }
        public DateTime? SentDT{ get; set; }

        public int? UserID { get; set; }

        public eActivationResponseType ActivationResponseType
        {
            get
            {
                return (eActivationResponseType)ActivationResponseTypeID;
            }
        }

        public string AccountName { get; set; }

        public string CreatedUserName { get; set; }

        public bool IsSend { get; set; }
        #endregion
    }
}
