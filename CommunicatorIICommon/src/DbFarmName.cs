/*
 * Defines a farm-name record with an ID and a name, and a connector whose DeleteFarmName calls the
 * inherited CleanTable.
 */
using System.Runtime.Serialization;

namespace CommunicatorIICommon
{
    [DataContract]
    public class FarmNameTable : RESTable<FarmNameTable>
    {
        [DataMember] public string ID { get; set; }

        [DataMember] public string Name { get; set; }
    }

    public class DBFarmName : DbConnector<FarmNameTable>
    {
        public void DeleteFarmName()
        {
            CleanTable();
        }
    }
}
