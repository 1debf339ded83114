/*
 * Pending invitation record covering the account, the invited email and display name, the access
 * type, and send and response details. ActivationResponseType casts ActivationResponseTypeID
 * straight to the enum. An unmatched number comes through unchanged, and a new record gives the
 * enum's zero value.
 */
using DalraZo.Contract.VelvonoUsers.Enums;

namespace DalraZo.Core.VelvonoUsers.ServiceContract
{
    public class tb_PendingInvitations
    {
        public int ID { get; set; }
        public int AccountID { get; set; }
        public int? CreatedUserID { get; set; }
        public System.DateTime? CreatedDT { get; set; }
        public string UserEmailAddress { get; set; }
        public int AccessTypeID { get; set; }
        public string Comments { get; set; }
        public bool IsActive { get; set; }
        public int ActivationResponseTypeID { get; set; }
        public System.DateTime? ActivationResponseTypeDT { get; set; }
        public string UserDisplayName { get; set; }
        public System.DateTime? SentDT { get; set; }
        public int? UserID { get; set; }

        public eActivationResponseType ActivationResponseType { get { return (eActivationResponseType)ActivationResponseTypeID; } }

        public string AccountName { get; set; }
        public string CreatedUserName { get; set; }
        public bool IsSend { get; set; }
    }
}
