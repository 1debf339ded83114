/*
 * One page of a table together with a total row count.
 */
using System.Data;

namespace DalraZo.Contract
{
    public class clsResponsePageData
    {
        public int TotalRows { set; get; }

        public DataTable PageDataTable { set; get; }
    }
}
