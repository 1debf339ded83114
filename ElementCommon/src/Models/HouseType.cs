/*
 * Three house kinds, numbered 0 to 2: birds, pigs, room.
 */
namespace Element.Common.Models
{
    public enum HouseType
    {
        Birds,
        Pigs,
        Room,
    }
}
