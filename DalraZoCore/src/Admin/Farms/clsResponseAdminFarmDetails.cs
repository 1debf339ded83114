/*
 * Holds three settable lists together: farm users, houses, and account records from the aliased
 * users service contract.
 */
using System.Collections.Generic;
using RotUsersService = DalraZo.Core.VelvonoUsers.ServiceContract;
namespace DalraZo.Core.Admin.Farms
{
    public class clsResponseAdminFarmDetails
    {
        /// <summary>
        /// No list has an initializer, so each stays null until a caller assigns it.
        /// </summary>
        public List<clsFarmUser> ConnectedUsers { get; set; }
        public List<clsHouse> FarmHouses { get; set; }
        public List<RotUsersService.tb_Accounts> LstAccounts { get; set; }
    }
}
