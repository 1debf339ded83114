using System.Collections.Generic;
using System.Data;

namespace SelleTor.Model
{
    public class ExportParams
    {

        public int HouseNumber { get; set; }
        public Dictionary<string, string> HouseInfo { get; set; }

        public DataTable HouseInfoDT { get; set; }

        public Dictionary<int, DataSet> TablesToExport { get; set; }

        public DataSet TableToExport { get; set; }

        public string Path { get; set; }

        public string FarmName { get; set; }

        public Dictionary<int, string> ListOfCommands { get; set; }

        public Dictionary<int, string> DicMTecHousesDeviceIds { get; set; }

        public Dictionary<int, int> SiloCapacity{ get; set; }

        public  float? OpticFlocValue;
    }
}
