using System;
using System.Collections.Generic;
using System.Data;
using DalraZo.Core;

namespace DalraZo.Contract
{
    /// <summary>The farm dashboard shaped for the web pages (clsMngIns_CommandHelpers.ConvertUnifiedDashboard); it holds DalraZoCore's clsHouse, so it is built here.</summary>
    public class clsResponseUnifiedDashboardData
    {
        public DateTime LastUpdateDT { get; set; }
        public bool IsDataChanged { get; set; }
        public bool IsAlarmsDataChanged { get; set; }
        public bool IsFirstDataLoad { get; set; }
        public DataTable HousesAlarms { get; set; }
        public List<clsHouse> FarmHouses { get; set; } = new List<clsHouse>();
        public Dictionary<string, Dictionary<string, string>> DicComparisonItems { get; set; } = new Dictionary<string, Dictionary<string, string>>();
    }
}
