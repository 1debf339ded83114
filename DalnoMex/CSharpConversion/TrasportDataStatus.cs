/*
 * Success or failure result, numbered 0 and 1 by default since no values are written.
 */
namespace DalnoMex
{
    public enum TrasportDataStatus
    {
        TrasportData_OK,
        TrasportData_FAILED,
    }
}
