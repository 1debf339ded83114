/*
 * Holds a house number, a room number and a warning status together as one settable response
 * object.
 */
using Velvono.Interfaces.Models;

namespace DalraZo.Contract
{


    public class clsWarningMsgReponse
    {
        /// <summary>
        /// Leaves both numbers at zero and the status at its default until a caller sets them.
        /// </summary>
        public clsWarningMsgReponse() { }


        #region properties


        public int HouseNumber { get; set; }
        public int RoomNumber { get; set; }
        public clsWarningStatus WarningStatus { get; set; }

        #endregion

    }
}
