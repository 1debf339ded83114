using Velvono.Interfaces.Enums;

namespace Velvono.Interfaces.Models
{
    public class clsComTestResult
    {
        public eComTestResult ComTestResult;
        public CommunicarionErrorInfo CommunicarionErrorInfo;
        public string Message;

        public clsComTestResult() { }

        public clsComTestResult(eComTestResult ComTestResult, CommunicarionErrorInfo CommunicarionErrorInfo, string Message)
        {
            this.ComTestResult = ComTestResult;
            this.CommunicarionErrorInfo = CommunicarionErrorInfo;
            this.Message = Message;
        }
    }
}
