/*
 * Pairs a house number and a room number with the units object for them.
 */
namespace DalraZo.Contract
{
    public class clsUnitsReponse
    {
        public int HouseNumber { get; set; }

        public int RoomNumber { get; set; }

        public Velvono.Interfaces.Models.clsUnits Units { get; set; }
        

    }
}
