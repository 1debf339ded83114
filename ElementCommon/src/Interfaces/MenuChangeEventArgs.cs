/*
 * Describes a menu change for a house, room and command. TableState defaults to Succeeded, the
 * enum's first value.
 */
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public class MenuChangeEventArgs
    {
        public int HouseNumber { get; set; }

        public int RoomNumber { get; set; }

        public string CommandName { get; set; }

        public TableState TableState { get; set; }
    }

    public enum TableState { Succeeded, Empty, Inserted }
}
