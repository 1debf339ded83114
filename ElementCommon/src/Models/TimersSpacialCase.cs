/*
 * Four timer cases, 0 to 3, from Basic to combined cycles.
 */
namespace Element.Common.Models
{
    public enum TimersSpacialCase
    {
        Basic,
        EnableTimerCycle,
        EnableTempratureCycle,
        EnableTimerTempTempratureCycle
    }
}
