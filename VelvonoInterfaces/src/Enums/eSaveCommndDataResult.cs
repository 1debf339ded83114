/*
 * Outcome of saving command data, with None at zero as the default before any result.
 */
namespace Velvono.Interfaces.Enums
{
    public enum eSaveCommndDataResult
    {
        None = 0,
        Success = 1,
        Fail = 2,
        Fail_Timout = 3
    }
}
