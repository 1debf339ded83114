/*
 * Holds an error code and message. The parameterless constructor starts at code 0 with an empty
 * message, and SetError overwrites both fields on an existing instance.
 */
using DalraZo.Helpers.Validation;

namespace DalraZo.Helpers.Services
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
