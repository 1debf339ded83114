/*
 * Wraps a DataSet with HouseNumber, MenuID and RequestID as the JSON envelope the Excel converter
 * writes and reads.
 */
using System.Data;

namespace DalraZo.Helpers
{
    public class clsDataFile
    {
        public int HouseNumber { get; set; }

        public int MenuID { get; set; }

        public DataSet dsData { get; set; }

        public string RequestID { get; set; }
    }
}
