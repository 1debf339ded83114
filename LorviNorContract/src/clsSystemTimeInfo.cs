using System;

namespace LorviNor.Contract
{
    // The system clock settings passed between the web site and the updater.
    public class clsSystemTimeInfo
    {
        public DateTime SystemDateTime { get; set; }
        public string TimeZoneId { get; set; }
    }
}
