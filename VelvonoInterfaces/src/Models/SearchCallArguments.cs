/*
 * Lists specific house numbers to find under one request and token; the list is kept by reference,
 * and a null or empty list is stored as given.
 */
using System.Collections.Generic;

namespace Velvono.Interfaces.Models
{
    public class SearchCallArguments
    {
        public string RequestID;
        public string TokenID;
        public List<int> HousesNumberToFind;
        public int ClientLanguageIndex;

        public SearchCallArguments(string RequestID, string TokenID, List<int> HousesNumberToFind, int ClientLanguageIndex)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.HousesNumberToFind = HousesNumberToFind;
        }
    }
}
