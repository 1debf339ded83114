/*
 * Capacity unit codes in one byte: M3H is 0, CFM is 1.
 */
namespace Element.Common.Models
{
    public enum CapcityUnits : byte
    {
        M3H = 0,
        CFM = 1,
    }
}
