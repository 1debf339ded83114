/*
 * Groups a display text and an optional type number with a DataTable of items.
 */
using System.Data;

namespace DalraZo.Contract
{
    public class clsSwitchesAndRelaysGroup
    {
        public string GroupText { get; set; }

        public int? GroupType { get; set; }

        public DataTable Items { get; set; }
    }
}
