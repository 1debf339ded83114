/*
 * Validates a serial number the user typed twice, then asks the server whether it may be
 * registered. Both values come from dicParams, which the runner fills. The format-and-match check
 * runs first, and the server is called only when it passes, so a malformed entry never causes a
 * network call.
 */
using System.Text.RegularExpressions;
using DalraZo.Core;
using DalraZo.GatewayBL;
using DalraZo.Helpers;
using DalraZo.Helpers.Validation;

namespace DalraZo.TestCommbox.BL.TestTypes
{
    #region TestSerialNumberVerification

    /// <summary>
    /// בדיקת אימות מספר סידורי
    /// </summary>
    public class TestSerialNumberVerification : clsTestAbstract
    {
        public TestSerialNumberVerification() : base(0, null, null) { }

        #region Constructor -----------------------------------------------------------
        public TestSerialNumberVerification(int prmTestID, string prmTestName, TestableGroup prmTestGroupObj)
            : base(prmTestID, prmTestName, prmTestGroupObj)
        {
        }
        #endregion

        #region Methods ---------------------------------------------------------------
        /// <summary>
        /// הרצת הבדיקה
        /// </summary>    
        /// <returns></returns>
        public override bool? RunTest()
        {
            bool? verifySerialNumberOk = false;


            string serialNumber;
            string confirmSerialNumber;

            // If either key is absent, the test fails with the invalid-serial message. A key that
            // is present with a null value reaches Regex.IsMatch, which throws, and the exception
            // is left to the caller.
            if (this.dicParams.TryGetValue("SerialNumber", out serialNumber) && this.dicParams.TryGetValue("ConfirmSerialNumber", out confirmSerialNumber))
            {

                // The serial must be exactly 12 ASCII letters or digits, and the confirmation must
                // be identical, including case. For example, "AB12CD34EF56" confirmed as
                // "ab12CD34EF56" fails.
                verifySerialNumberOk = Regex.IsMatch(serialNumber, "^[a-zA-Z0-9]{12}$") && serialNumber == confirmSerialNumber;

                if (verifySerialNumberOk == false)
                {
                    lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_InvalidSerialNumber" });
                }

                if (verifySerialNumberOk == true)
                {
                    try
                    {
                        // The server's answer replaces the result. Outside Gateway mode this check
                        // returns false, so this test cannot pass there.
                        verifySerialNumberOk = clsMngStat_TestsRunner.IsRegisterComboxValid(serialNumber);
                        if (verifySerialNumberOk == false)
                        {
                            lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_Combox_Already_Registered" });
                        }
                    }
                    catch (System.Exception ex)
                    {
                        verifySerialNumberOk = false;
                        lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = ex.Message });
                    }
                }
            }
            else
            {
                lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_InvalidSerialNumber" });
            }

            return verifySerialNumberOk;
        }
        #endregion
    }
    #endregion
}
