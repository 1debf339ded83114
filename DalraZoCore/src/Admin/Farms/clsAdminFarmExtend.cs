/*
 * Extends a registered gateway record with its owner's name and its house numbers, kept both as a
 * list and as a string.
 */
using DalraZo.Core.VelvonoUsers.ServiceContract;
using System.Collections.Generic;

namespace DalraZo.Core.Admin.Farms
{
    public class clsAdminFarmExtend : tb_RegisteredGateways
    {
        public List<int> Houses { get; set; }
        public string OwnerName { get; set; }
        public string HousesStr { get; set; }
    }
}
