/*
 * Seven house modes, numbered 0 to 6 in listed order.
 */
namespace Element.Common.Models
{
    public enum HouseMode
    {
        FULL_HOUSE,
        FIRST_BROOD,
        SECOND_BROOD,
        THIRD_BROOD,
        EMPTY_HOUSE,
        Automatic,
        Debug,
    }
}
