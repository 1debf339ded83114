/*
 * Status of a log entry; clsLogLine also stores it as an integer.
 */
namespace LorviNor.Enums
{
    public enum eLogStatus
    {
        None = 0,
        Pass = 1,
        Fail = 2,
        eStart = 3,
        eDetails = 4,
        eError = 5
    }
}
