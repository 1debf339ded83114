/*
 * Checks that the web server can be reached, by one of two routes chosen by the IsDiagnosticMode
 * parameter. In diagnostic mode it asks the registration service about the SerialNumber parameter,
 * and passes when the service does not report that serial as valid. Otherwise it fetches the
 * server date and passes if the reply parses as a whole number. Failures add a localized
 * validation, and the normal route also records the exception on the test.
 */
using System;
using DalraZo.Contract;
using DalraZo.Helpers;
using DalraZo.Helpers.Validation;

namespace DalraZo.TestCommbox.BL.TestTypes
{
    #region TestWasOpen

    /// <summary>
    /// בדיקת חיבור לשרת הווב
    /// </summary>
    public class TestVelvonoWebConnection : clsTestAbstract
    {
        public TestVelvonoWebConnection() : base(0, null, null) { }

        public string RotemwebUrl { get; set; }

        #region Constructor -----------------------------------------------------------
        public TestVelvonoWebConnection(int prmTestID, string prmTestName, TestableGroup prmTestGroupObj, string prmRotemwebUrl) : base(prmTestID, prmTestName, prmTestGroupObj)
        {
            this.RotemwebUrl = prmRotemwebUrl;
        }
        #endregion
        #region Methods ---------------------------------------------------------------
        /// <summary>
        /// הרצת הבדיקה
        /// </summary>    
        /// <returns></returns>
        public override bool? RunTest()
        {
            bool? outIsPass = false;

            bool isDiagnosticMode = false;

            if (this.dicParams.ContainsKey("IsDiagnosticMode"))
            {
                isDiagnosticMode = Boolean.Parse(this.dicParams["IsDiagnosticMode"]);
            }

            if (isDiagnosticMode)
            {
                try
                {
                    // The result is inverted: a serial that the service reports as valid fails
                    // here with the not-registered message. Reading SerialNumber through the
                    // indexer throws if the key is missing, and the catch reports that as a
                    // connection failure.
                    outIsPass = !clsMngStat_TestsRunner.IsRegisterComboxValid(this.dicParams["SerialNumber"]);
                    if (outIsPass == false)
                    {
                        this.lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_NotRegistered" });
                    }
                }
                catch (Exception)
                {
                    this.lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_VelvonoWebConnectionFaild" });
                }
            }
            else
            {
                string url = clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/GetServerDate");

                try
                {
                    long temp;
                    // The date is expected as digits only, for example "123456". Any non-numeric
                    // body, including an empty one, leaves the test failing.
                    if (long.TryParse(clsHelperMngStat_Url.GetUrlContentStr(url, false), out temp))
                    {
                        outIsPass = true;
                    }
                }
                catch (Exception ex)
                {
                    this.OutExceptionObj = ex;
                    this.OutFriendlyErrorMessage = ex.Message;
                }

                if (outIsPass == false)
                {
                    this.lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_VelvonoWebConnectionFaild" });
                }
            }

            return outIsPass;
        }
        #endregion
    }
    #endregion
}
