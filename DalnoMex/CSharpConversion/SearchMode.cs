/*
 * Chooses search by closed list, which is 0 and the default, or by range, which is 1.
 */
namespace DalnoMex
{
    public enum SearchMode
    {
        ClosedListSearch,
        RangeSearch
    }
}
