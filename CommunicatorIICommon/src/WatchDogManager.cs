namespace CommunicatorIICommon
{
    /// <summary>
    /// The board's watchdog manager, which CommunicatorII and SmsSenderService create and call nothing else on. The watchdog service it
    /// would feed (WDTManagerService) is not in the repo, so it holds nothing yet.
    /// </summary>
    public class WatchDogManager
    {
    }
}
