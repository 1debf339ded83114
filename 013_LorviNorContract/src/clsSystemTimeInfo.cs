namespace LorviNor.Contract
{
    // The system clock settings passed between the web site and the updater; callers read no member of it.
    public class clsSystemTimeInfo
    {
    }
}
