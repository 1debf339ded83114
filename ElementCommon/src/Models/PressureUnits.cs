/*
 * Pressure units in one byte, valued 0 to 5, with NONE last.
 */
namespace Element.Common.Models
{
    public enum PressureUnits : byte
    {
        MILIBAR,
        INWC,
        PASCAL,
		CMWC,
        MMWC,
		NONE
    }
}
