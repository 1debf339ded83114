using System.Data;

namespace Velvono.Interfaces.Models
{
    public class clsCheckValidationResult
    {
        public DataTable CheckValidationChanges;
        public string ErrorMsg;
        public eCheckValidErrorCodes ErrorCode;
    }
}
