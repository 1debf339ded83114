/*
 * Carries a validation outcome: a copy of the checked table with an error code and message, which
 * Reset clears; a second class holds numeric min, max and message strings.
 */
using System.Data;

namespace DalnoMex
{
    public class CheckValidationResult
    {
        public DataTable CheckValidationChanges;
        public string ErrorMsg;
        public CheckValidErrorCodes ErrorCode;

        public void Reset(DataTable DataTable)
        {
            // Copy input data structure
            CheckValidationChanges = DataTable.Copy();
            ErrorCode = DalnoMex.CheckValidErrorCodes.EC_NoError;
            ErrorMsg = "";
        }
    }
    public class NumricMinMaxValueObject
    {
        public string MinValue;
        public string MaxValue;
        public string Message;
    }

}
