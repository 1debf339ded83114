/*
 * Two display resolutions, with Low at 0 as the default.
 */
namespace DalnoMex
{
    public enum ResolutionDisplay
    {
        Low,
        High
    }
}
