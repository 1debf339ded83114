/*
 * Eight int-backed types numbered 0 to 7, whose first two match VentMode's values.
 */
namespace DalnoMex
{
    public enum eVentType
    {
        PRECISION = 0,
        STANDARD = 1,
        LAYERS = 2,
        NATURAL = 3,
        PLUS = 4,
        PLUS_SE =5,
        OLD = 6,
        OLD_SE =7,
    }
}
