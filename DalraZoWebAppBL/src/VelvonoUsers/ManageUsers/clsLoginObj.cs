/*
 * Bundles a logged-in user's record with that user's pending invitations. The constructor starts
 * the list empty, so callers can add items without a null check.
 */
using System.Collections.Generic;
using DalraZo.Core.VelvonoUsers;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Helpers.Data;

namespace DalraZo.WebAppBL.VelvonoUsers.ManageUsers
{
    public class clsLoginObj
    {
        public Users UserObj { get; set; }
        public List<tb_PendingInvitations> LstPendingInvitations { get; set; }


        public clsLoginObj()
        {
            LstPendingInvitations = new List<tb_PendingInvitations>();
        }
    }
}
