namespace Element.Common.Models
{
    public enum ScanUpdateResult
    {
          PASSED,                                                     //              =   "PASSED",
          FAILED,                                                     //              =   "FAILED",
          IN_PROGRESS,                                                //              =   "IN_PROGRESS",
          NOT_SUPPORTED,                                              //              =   "NOT_SUPPORTED",
          LOADING,                                                    //              =   "LOADING"
          // a step begins, a step ends (its message tells how)
          Start = IN_PROGRESS,
          End = PASSED,
    }
}
