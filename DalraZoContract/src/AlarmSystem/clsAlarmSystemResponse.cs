using System.Collections.Generic;
using DalraZo.Contract.AlarmSystem.Enums;

namespace DalraZo.Contract.AlarmSystem
{
    /// <summary>The answer of the alarm system (the communicator service): its errors, and its data as an encrypted data set string.</summary>
    public class clsAlarmSystemResponse
    {
        public List<eAlarmSystemErrorTypes> LstErrors { get; set; }

        public string DataStr { get; set; }

        public bool IsDataTable { get; set; }

        public List<object> lstContacts { get; set; }

        public bool IsSuccess
        {
            get { return LstErrors == null || LstErrors.Count == 0; }
        }

        public clsAlarmSystemResponse()
        {
            LstErrors = new List<eAlarmSystemErrorTypes>();
        }
    }

    /// <summary>What a gateway sends the web server for the alarm system (e-mail alarms).</summary>
    public class clsAlarmSystemWebRequest
    {
        public string DataStr { get; set; }

        public string GatewayName { get; set; }

        public string GatewayAliasName { get; set; }

        public string UserLanguage { get; set; }
    }
}
