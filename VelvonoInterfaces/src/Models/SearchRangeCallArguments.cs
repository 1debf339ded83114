/*
 * Requests a search described by two integers, HousesNumbersToSearch and MaxNumberOfHousesOnSite,
 * instead of SearchCallArguments' explicit list. The constructor only copies them and checks
 * neither value nor how they relate.
 */
namespace Velvono.Interfaces.Models
{
    public class SearchRangeCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int HousesNumbersToSearch;
        public int MaxNumberOfHousesOnSite;
        public int ClientLanguageIndex;

        public SearchRangeCallArguments(string RequestID, string TokenID, int HousesNumbersToSearch, int MaxNumberOfHousesOnSite, int ClientLanguageIndex)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.HousesNumbersToSearch = HousesNumbersToSearch;
            this.MaxNumberOfHousesOnSite = MaxNumberOfHousesOnSite;
            this.ClientLanguageIndex = ClientLanguageIndex;
        }
    }
}
