/*
 * Scan update results with fixed values from PASSED at zero to five.
 */
namespace Velvono.Interfaces.Models
{
    public enum eScanUpdateResult
    {
        PASSED = 0,
        FAILED = 1,
        IN_PROGRESS = 2,
        NOT_SUPPORTED =3,
        LOADING =4,
        TaskRemoval = 5
    }
}
