/*
 * Carries a list of registered gateway records together with TotalRows, a separate count that is
 * not derived from the list.
 */
using System.Collections.Generic;
using RotUserService = DalraZo.Core.VelvonoUsers.ServiceContract;

namespace DalraZo.Core.Admin.Farms
{
    public class clsResponseAdminFarm
    {
        public List<RotUserService.tb_RegisteredGateways> lstFarms { get; set; }
        public int TotalRows { get; set; }

        public clsResponseAdminFarm()
        {
            // Starting with an empty list lets callers add to or enumerate lstFarms without a null
            // check.
            lstFarms = new List<RotUserService.tb_RegisteredGateways>();
        }
    }
}
