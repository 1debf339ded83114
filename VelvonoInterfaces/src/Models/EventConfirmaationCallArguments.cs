/*
 * Describes a client's confirmation of an event on one house: which eEventConfirmation it is, plus
 * an untyped AdditionalData payload the receiver must cast.
 */
namespace Velvono.Interfaces.Models
{
    public class EventConfirmaationCallArguments
    {
        public string TokenID;
        public int TargetHouseNumber;
        /// <summary>
        /// Not a constructor parameter, so it stays 0 unless set after construction.
        /// </summary>
        public int TargetRoomNumber = 0;
        public int ClientLanguageIndex;
        public eEventConfirmation EventConfirmed;
        public object AdditionalData; 

        public EventConfirmaationCallArguments(string TokenID, int TargetHouseNumber, int ClientLanguageIndex, eEventConfirmation EventConfirmed, object AdditionalData)
        {
            this.TokenID = TokenID;
            this.TargetHouseNumber = TargetHouseNumber;
            this.ClientLanguageIndex = ClientLanguageIndex;
            this.EventConfirmed = EventConfirmed;
            this.AdditionalData = AdditionalData;
        }
    }
}
