/*
 * Pairs one page of admin users with a total row count; lstUsers starts as an empty list.
 */
using System.Collections.Generic;

namespace DalraZo.Core.Admin.AdminUsers
{
    public class clsResponseAdminUser
    {
        public int TotalRows { get; set; }
        public List<clsAdminUserExtend> lstUsers { get; set; }

        public clsResponseAdminUser() { lstUsers = new List<clsAdminUserExtend>(); }
    }
}
