// LorviNor copy of the DalraZo.Helpers class of the same name, as the updater's callers name it.
using LorviNor.Helpers.Validation;

namespace LorviNor.Helpers.Services
{
    public class clsResponseError
    {
        public int ErrorCode { get; set; }

        public string ErrorMessage { get; set; }

        public clsResponseError()
        {
            this.ErrorCode = 0;
            this.ErrorMessage = "";
        }

        public clsResponseError(int prmErrorCode, string prmErrorMessage)
        {
            this.ErrorCode = prmErrorCode;
            this.ErrorMessage = prmErrorMessage;
        }

        public void SetError(int prmErrorCode, string prmErrorMessage)
        {
            this.ErrorCode = prmErrorCode;
            this.ErrorMessage = prmErrorMessage;
        }
    }
}
