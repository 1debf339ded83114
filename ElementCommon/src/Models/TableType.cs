/*
 * Table kinds; UserMenu shares Front's value 4, so RoomMenu takes 5.
 */
namespace Element.Common.Models
{
    public enum TableType
    {
        Dashboard,
        Common,
        Data,
        BackEnd,
        Front,
        UserMenu = Front,
        RoomMenu
    }
}
