/*
 * Plural form of the menu-and-layout request: it targets a list of houses at once and answers
 * through one GetControllersMenusAndLayoutsCallback. The list is stored by reference, so later
 * changes the caller makes to it show in this object.
 */
using System.Collections.Generic;

namespace Velvono.Interfaces.Models
{
    public class GetControllersMenuLayoutCallArguments
    {
        public string RequestID;
        public string TokenID;
        public List<int> TargetHousesNumber;
        /// <summary>
        /// Applies to every listed house and stays 0, because the constructor never sets it.
        /// </summary>
        public int TargetRoomNumber = 0;
        public int ClientLanguageIndex;
        [System.NonSerialized] // the engine wrapper copies these arguments by JSON and keeps the callback itself
        public GetControllersMenusAndLayoutsCallback ResponseCallback;

        public GetControllersMenuLayoutCallArguments(string RequestID, string TokenID,
            List<int> TargetHousesNumber, int ClientLanguageIndex,
            GetControllersMenusAndLayoutsCallback ResponseCallback)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.TargetHousesNumber = TargetHousesNumber;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.ResponseCallback = ResponseCallback;
        }
    }
}
