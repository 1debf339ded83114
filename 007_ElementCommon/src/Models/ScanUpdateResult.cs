namespace Element.Common.Models
{
    public enum ScanUpdateResult
    {
          PASSED,                                                     //              =   "PASSED",
          FAILED,                                                     //              =   "FAILED",
          IN_PROGRESS,                                                //              =   "IN_PROGRESS",
          NOT_SUPPORTED,                                              //              =   "NOT_SUPPORTED",
          LOADING,                                                    //              =   "LOADING"
    }
}
