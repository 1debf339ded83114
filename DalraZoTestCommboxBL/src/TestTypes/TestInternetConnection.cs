/*
 * Tests internet access by asking the URL helper whether a given address opens, and returns the
 * helper's verdict as the test result. The helper's friendly error text is copied onto the test on
 * every run, even on success. A failure adds one localized validation.
 */
using DalraZo.Helpers;
using DalraZo.Helpers.Validation;

namespace DalraZo.TestCommbox.BL.TestTypes
{
    #region TestInternetConnection

    /// <summary>
    /// בדיקת פתיחת אינטרנט
    /// </summary>
    public class TestInternetConnection : clsTestAbstract
    {
        public TestInternetConnection() : base(0, null, null) { }

        #region Properties ------------------------------------------------------------
        
        /// <summary>
        /// תונן URL לבדיקת פתיחה
        /// </summary>
        public string UrlToCheck { get; private set; }

        #endregion

        #region Constructor -----------------------------------------------------------
        public TestInternetConnection(int prmTestID, string prmTestName, TestableGroup prmTestGroupObj, string prmUrlToCheck) : base(prmTestID, prmTestName, prmTestGroupObj)
        {
            this.UrlToCheck = prmUrlToCheck;
        }
        #endregion

        #region Methods ---------------------------------------------------------------
        /// <summary>
        /// הרצת הבדיקה
        /// </summary>    
        /// <returns></returns>
        public override bool? RunTest()
        {
            string outFriendlyErrorMessage;

            // A null result from the helper is returned as it is and adds no validation; only an
            // explicit false adds one.
            bool? outIsPass = clsHelperMngStat_Url.CheckUrl(this.UrlToCheck, out outFriendlyErrorMessage);
            this.OutFriendlyErrorMessage = outFriendlyErrorMessage;

            if (outIsPass == false)
            {
                lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_InternetConnectionFaild" });
            }

            return outIsPass;
        }
        #endregion
    }
    #endregion
}
