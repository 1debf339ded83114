/*
 * Carries a DataSet to write to one menu on one house and room, with an optional callback for the
 * outcome. It is the only argument class whose constructor takes TargetRoomNumber, so every
 * construction overwrites the initializer's 0.
 */
using System.Data;

namespace Velvono.Interfaces.Models
{
    public class SaveCallArguments
    {
        public string RequestID;
        public string TokenID;
        public int TargetHouseNumber;
        public int TargetRoomNumber = 0;
        public int MenuID;
        /// <summary>
        /// Held by reference; the DataSet is not copied.
        /// </summary>
        public DataSet DataToTransmit;
        public int ClientLanguageIndex;
        [System.NonSerialized] // the engine wrapper copies these arguments by JSON and keeps the callback itself
        public SaveCallback ResponseCallback;

        public SaveCallArguments(string RequestID, string TokenID, int TargetHouseNumber, int TargetRoomNumber, int MenuID, DataSet DataToTransmit, int ClientLanguageIndex, SaveCallback ResponseCallback = null)
        {
            this.RequestID = RequestID;
            this.TokenID = TokenID;
            this.TargetHouseNumber = TargetHouseNumber;
            this.TargetRoomNumber = TargetRoomNumber;
            this.MenuID = MenuID;
            this.DataToTransmit = DataToTransmit;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.ResponseCallback = ResponseCallback;
        }
    }
}
