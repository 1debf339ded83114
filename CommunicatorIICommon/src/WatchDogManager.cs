namespace CommunicatorIICommon
{
    /// <summary>
    /// The board's watchdog manager, which 004 and 036 create and call nothing else on. The watchdog service it
    /// would feed (WDTManagerService) is not in the repo, so it holds nothing yet.
    /// </summary>
    public class WatchDogManager
    {
    }
}
