/*
 * Carries only the caller's TokenID for IRNBLEngine.GetHistoryTables.
 */
namespace Velvono.Interfaces.Models
{
    public class GetHistoryTablesCallArguments
    {
        public string TokenID;
        public GetHistoryTablesCallArguments(string TokenID)
        {
            this.TokenID = TokenID;
        }
    }
}
