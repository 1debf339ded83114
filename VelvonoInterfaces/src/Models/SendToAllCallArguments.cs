/*
 * Carries a table edit made on TargetHouseNumber, menu MenuID, to be sent to each house in
 * DestinationHousesList, with a callback for the outcome. Both the list and the DataSet are stored
 * by reference, so later changes the caller makes to them show in this object.
 */
using System.Collections.Generic;
using System.Data;

namespace Velvono.Interfaces.Models
{
    public class SendToAllCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int TargetHouseNumber;
        public List<int> DestinationHousesList;
        /// <summary>
        /// Never set by the constructor, so it stays 0 unless assigned after construction.
        /// </summary>
        public int TargetRoomNumber = 0;
        public int MenuID;
        public DataSet DataToTransmit;
        public int ClientLanguageIndex;
        [System.NonSerialized] // the engine wrapper copies these arguments by JSON and keeps the callback itself
        public SendToAllCallback ResponseCallback;

        public SendToAllCallArguments(string RequestID, string TokenID, int TargetHouseNumber, List<int> DestinationHousesList, int MenuID, DataSet DataToTransmit, int ClientLanguageIndex, SendToAllCallback ResponseCallback)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.TargetHouseNumber = TargetHouseNumber;
            this.DestinationHousesList = DestinationHousesList;
            this.MenuID = MenuID;
            this.DataToTransmit = DataToTransmit;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.ResponseCallback = ResponseCallback;
        }
    }
}
