/*
 * Access type record with ordering, level and active fields. The audit user IDs and dates are
 * nullable, while OrderID and LevelID default to zero.
 */
namespace DalraZo.Core.VelvonoUsers.ServiceContract
{
    public class tbPrm_AccessTypes
    {
        public int AccessTypeID { get; set; }
        public int? CreatedUserID { get; set; }
        public int? LastUpdatedUserID { get; set; }
        public System.DateTime? LastUpdatedDT { get; set; }
        public System.DateTime? CreatedDT { get; set; }
        public string DisplayText { get; set; }
        public int OrderID { get; set; }
        public bool IsActive { get; set; }
        public int LevelID { get; set; }
    }
}
