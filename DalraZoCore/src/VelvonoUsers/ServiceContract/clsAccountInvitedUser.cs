/*
 * Adds IsDeleted, IsUpdated and IsAdded flags, all false by default, to a pending invitation
 * record.
 */
namespace DalraZo.Core.VelvonoUsers.ServiceContract
{
    public class clsAccountInvitedUser : tb_PendingInvitations
    {
        public bool IsDeleted { get; set; }
        public bool IsUpdated { get; set; }
        public bool IsAdded { get; set; }
    }
}
