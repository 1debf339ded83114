/*
 * Reply carrying a changed menu for one house and room.
 */
using Velvono.Interfaces.Models;

namespace DalraZo.Contract
{
    public class clsMenuChangeReponse
    {
        public int HouseNumber { set; get; }

        public int RoomNumber { set; get; }

        public clsMenuItem Menu { set; get; }
    }
}
