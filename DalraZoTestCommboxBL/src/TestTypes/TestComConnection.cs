/*
 * Checks one serial communication port by passing its name to the gateway API's COM test, and
 * passes only when the result comes back marked Success. The port name is fixed at construction
 * and read by RunTest. On failure RunTest appends one validation to the inherited lstValidations,
 * so that list must be cleared between runs to hold only the latest failure.
 */
using Velvono.Interfaces.Models;
using DalraZo.Core;
using DalraZo.Helpers;
using DalraZo.Helpers.Validation;

namespace DalraZo.TestCommbox.BL.TestTypes
{
    #region TestComConnection

    /// <summary>
    /// בדיקת התקן שמחובר לתקשורת לפי מספר הטורי שלו
    /// </summary>
    public class TestComConnection : clsTestAbstract
    {
        /// <summary>
        /// Parameterless form for serializers. The base constructor still creates empty parameter
        /// and validation lists, but the port stays null.
        /// </summary>
        public TestComConnection() : base(0, null, null) { }

        #region Fields ----------------------------------------------------------------
        /// <summary>
        /// פורט התקשורת לבדיקה
        /// </summary>
        private string comPortToTest;
        #endregion

        #region Constructor -----------------------------------------------------------
        public TestComConnection(int prmTestID, string prmTestName, string prmComPortToTest, TestableGroup prmTestGroupObj)
            : base(prmTestID, prmTestName, prmTestGroupObj)
        {
            this.comPortToTest = prmComPortToTest;
        }
        #endregion

        #region Methods ---------------------------------------------------------------
        /// <summary>
        /// הרצת הבדיקה
        /// </summary>    
        /// <returns></returns>
        public override bool? RunTest()
        {
            bool? outIsPass = true;

            clsComTestResult comTestResult = clsRNBLAPI_Gateway.RunComTest(comPortToTest);
            // A null result counts as a failure, the same as any status other than Success.
            if (comTestResult == null || comTestResult.ComTestResult != eComTestResult.Success)
            {
                outIsPass = false;
                clsValidationNotification validation = new clsValidationNotification() { Message = comPortToTest, MessageLanguageKey = "AP_TestCommbox_ComPortConnectionFaild" };
                // The port name fills the [ph_ComPort] placeholder so the localized message names
                // the failing port, for example COM2.
                validation.DicParams.Add("[ph_ComPort]", comPortToTest);
                lstValidations.Add(validation);
            }
            
            return outIsPass;
        }
        #endregion
    }
    #endregion
}
