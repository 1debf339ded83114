/*
 * Validation error codes: failures take negative values from -10000 to -9995, and EC_NoError is
 * zero.
 */
namespace Velvono.Interfaces.Models
{
    public enum eCheckValidErrorCodes
    {
        EC_Start = -10000,
        EC_EmptyCell = -9999,
        EC_NotNumeric = -9998,
        EC_NotInRange = -9997,
        EC_Negative = -9996,
        EC_Program = -9995,
        EC_NoError = 0
    }
}
