/*
 * Read-only record of a gateway error for one house and table name. It does not derive from
 * EventArgs.
 */
using Element.Common.Models;
namespace Element.Common.Interfaces
{
    public class GwErrorEventArgs
    {
        public int HouseNember { get; }

        public string TableName { get; }

        public GwResult GwResult { get; }

        public GwErrorEventArgs(int houseNember, string tableName, GwResult gwResult)
        {
            HouseNember = houseNember;
            TableName = tableName;
            GwResult = gwResult;
        }
    }
}
