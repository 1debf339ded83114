using DalraZo.Contract.Enums;

namespace DalraZo.Contract
{
    /// <summary>
    /// Contains params for GetSpecificRequestEventLogs.
    /// </summary>
    public class clsGetSpecificRequestEventLogsParams
    {
        public string SpecificRequestID { get; set; }

        public string LanguageName { get; set; }
    }
}
