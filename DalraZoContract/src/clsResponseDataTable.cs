/*
 * Reply pairing a message text with a DataTable.
 */
using System.Data;

namespace DalraZo.Contract
{
    public class clsResponseDataTable
    {
        public string Message { set; get; }

        public DataTable Data { set; get; }
    }
}
