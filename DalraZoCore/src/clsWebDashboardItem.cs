/*
 * Carries one dashboard entry: the current house and its value, the highest and lowest houses with
 * their values, numeric max, total, target and alarm limits, and unit and display text.
 */
using System.Collections.Generic;

namespace DalraZo.Core
{
    public class clsWebDashboardItem
    {
        public int CurrentHouseNumber { get; set; }
        public string CurrentHouseValue { get; set; }
        public string HighestHouse { get; set; }
        public string HighestHouseValue { get; set; }
        public string LowestHouse { get; set; }
        public string LowestHouseValue { get; set; }
        public double MaxValue { get; set; }
        public double TotalValue { get; set; }
        public double TargetValue { get; set; }
        public double LowAlarmValue { get; set; }
        public double HighAlarmValue { get; set; }
        public string UnitsStr { get; set; }
        public string DisplayText { get; set; }
        /// <summary>
        /// Nests entries of this same type, and the constructor leaves it null.
        /// </summary>
        public List<clsWebDashboardItem> LstTopHouses { get; set; }
        public string CurrentSubItemIndex { get; set; }
        public clsWebDashboardItem()
        {

        }
    }
}
