/*
 * Builds the commissioning test set and runs it, either one test at a time or all together on a
 * background task. CreateTestsRunnerManagerWithAllTests must be called first to fill DicTests.
 * RunTest and RunAllTests then write each test's OutIsPass, and GetCurrentTestsProgress is polled
 * to read the results. IsAllTestsCompleted is shared between the caller's thread and the
 * background task, and is set by RunTest, RunAllTests and, on init, GetCurrentTestsProgress.
 * Results travel on the test objects themselves, not on the clsRunTestsResults that the run
 * methods return.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using DalraZo.Contract;
using DalraZo.Helpers.Data;
using DalraZo.Helpers.Validation;
using DalraZo.TestCommbox.BL.TestTypes;

namespace DalraZo.TestCommbox.BL
{
    #region clsMngIns_TestsRunner

    /// <summary>
    /// מדור הכנה להרצת הבדיקות
    /// </summary>
    public class clsMngIns_TestsRunner
    {
        #region Fields ----------------------------------------------------------------

        /// <summary>
        /// מונה בדיקות
        /// </summary>
        private int testID = 1;


        #endregion


        #region Properties ------------------------------------------------------------
        /// <summary>
        /// מילון של הבדיקות לביצוע
        /// </summary>
        public ConcurrentDictionary<int, ITestable> DicTests { get; private set; }

        /// <summary>
        /// האם כל הבדיקות בוצעו
        /// </summary>
        public bool IsAllTestsCompleted { get; set; }
        #endregion


        #region Constructor -----------------------------------------------------------
        public clsMngIns_TestsRunner()
        {
            // The dictionary starts empty, so the run and progress methods work before any tests
            // are created.
            this.DicTests = new ConcurrentDictionary<int, ITestable>();
        }
        #endregion


        #region Methods ---------------------------------------------------------------


        /// <summary>
        /// הכנת כל הבדיקות
        /// </summary>
        /// <param name="prmUrlToCheckInternetConncetion"> כתובת דומיין לבדיקת הפתיחה של אינטרנט </param>
        /// <param name="prmRotemwebUrl"> כתובת דומיין שרת הווב </param>
        /// <param name="prmProductVersion"> גרסת המוצר </param>
        public void CreateTestsRunnerManagerWithAllTests(string prmUrlToCheckInternetConncetion, string prmRotemwebUrl, string prmProductVersion, bool IsCommboxRegistered, bool prmIsAlarmSystemEnabled)
        {
            //---------------------------- בדיקת מערכת הקומבוקס----------------------------------
            TestableGroup testComPortsGroup = null;
            // With the alarm system enabled, no COM port group or COM tests are created.
            if(prmIsAlarmSystemEnabled==false)
            {
                testComPortsGroup = new TestableGroup(1, "AP_CommboxTest_CommPortConnection_Name", "AP_CommboxTest_CommPortConnection", true);
            }
            

            //---------------------------- בדיקת פתיחת האינטרנט-----------------------------------
            TestableGroup testInternetOpenGroup = new TestableGroup(2, "AP_CommboxTest_InternetConnection_Name", "AP_CommboxTest_InternetConnection", true);

            //---------------------------- בדיקת פתיחת שרת הווב----------------------------------
            TestableGroup testVelvonoWebOpenGroup = new TestableGroup(3, "AP_CommboxTest_VelvonoWebConnection_Name", "AP_CommboxTest_VelvonoWebConnection", true);

            //---------------------------- בדיקת גרסת תמונה -------------------------------------
            TestableGroup testImageVersionGroup = new TestableGroup(4, "AP_CommboxTest_ImageVersion_Name", "AP_CommboxTest_ImageVersion", true);

            //---------------------------- בדיקת מספר סידורי-------------------------------------
            TestableGroup testSerialNumberVerificationGroup = new TestableGroup(5, "AP_CommboxTest_SerialNumberVerification_Name", "AP_CommboxTest_SerialNumberVerification", false);



            //יצירת מילון ריק
            this.DicTests = new ConcurrentDictionary<int, ITestable>();
            // IDs come from the instance counter, which is never reset. A second call therefore
            // continues numbering, for example from 8 after a first set of seven, while DicTests
            // is replaced with only the new tests. For an unregistered box without an alarm system
            // the IDs are: COM1=1, COM2=2, internet 3 and 4, web 5, version 6, serial 7.
            if (prmIsAlarmSystemEnabled == false)    //[ALARM_SYSTEM]
            {
                TestComConnection com1ConnTest = new TestComConnection(this.testID++, "AP_CommboxTest_Comm_X_Connection||1", "COM1", testComPortsGroup);
                Add(com1ConnTest);
                TestComConnection com2ConnTest = new TestComConnection(this.testID++, "AP_CommboxTest_Comm_X_Connection||2", "COM2", testComPortsGroup);
                Add(com2ConnTest);
            }

            // A registered box gets one unnamed internet test. An unregistered box gets two, told
            // apart by the number after the bars in their names.
            if (IsCommboxRegistered)
            {
                TestInternetConnection internetOpenTest = new TestInternetConnection(this.testID++, null, testInternetOpenGroup, prmUrlToCheckInternetConncetion);
                Add(internetOpenTest);
            }
            else
            {
                TestInternetConnection internetOpenTest1 = new TestInternetConnection(this.testID++, "AP_CommboxTest_InternetConnection_X||1", testInternetOpenGroup, prmUrlToCheckInternetConncetion);
                Add(internetOpenTest1);
                TestInternetConnection internetOpenTest2 = new TestInternetConnection(this.testID++, "AP_CommboxTest_InternetConnection_X||2", testInternetOpenGroup, prmUrlToCheckInternetConncetion);
                Add(internetOpenTest2);
            }

            TestVelvonoWebConnection rotemwebOpenTest = new TestVelvonoWebConnection(this.testID++, null, testVelvonoWebOpenGroup, prmRotemwebUrl);
            Add(rotemwebOpenTest);

            TestIsLastVersion versionTest = new TestIsLastVersion(this.testID++, null, testImageVersionGroup, prmProductVersion);
            Add(versionTest);

            // Serial verification is added only while the box is unregistered. Its group is the
            // only one created as non-diagnostic, so diagnostic progress views never include it.
            if (IsCommboxRegistered==false)
            {
                TestSerialNumberVerification serialNumberVerificationTest = new TestSerialNumberVerification(this.testID++, null, testSerialNumberVerificationGroup);
                Add(serialNumberVerificationTest);
            }
        }

        /// <summary>
        /// הוספת בדיקה למילון
        /// </summary>
        /// <param name="prmTestObj"> טיפול בבדיקה </param>
        public void Add(ITestable prmTestObj)
        {
            // TryAdd keeps the first test stored under an ID and silently ignores a later test
            // with the same TestID.
            this.DicTests.TryAdd(prmTestObj.TestID, prmTestObj);
        }

        /// <summary>
        /// הסרת בדיקה מהמילון
        /// </summary>
        /// <param name="prmTestID">   בדיקה ID </param>
        public void Remove(int prmTestID)
        {
            ITestable testObj;
            // An ID that is not present is ignored.
            this.DicTests.TryRemove(prmTestID, out testObj);
        }

        /// <summary>
        ///הרצת בדיקה נבחרת
        /// </summary>
        /// <param name="prmTestID">מזהה חד ערכי של הבדיקה</param>
        /// <param name="prmSerialNumber">מספר סידורי</param>
        /// <param name="prmConfirmSerialNumber">אישור מספר סידורי</param>
        /// <param name="prmIsDiagnosticMode">מצב אבחון</param>
        public clsRunTestsResults RunTest(int prmTestID, string prmSerialNumber, string prmConfirmSerialNumber, bool prmIsDiagnosticMode)
        {
            clsRunTestsResults runTestResults = new clsRunTestsResults();
            // The test is found by scanning the values for TestID. An unknown ID runs nothing, but
            // the completion flag below is still recomputed.
            ITestable TestObj = this.DicTests.Values.FirstOrDefault(e => e.TestID == prmTestID);
            if (TestObj != null)
            {
                // Clearing first makes each run report only its own validations and see only these
                // three parameters. The diagnostic flag is stored as "True" or "False" so the
                // tests can parse it back.
                TestObj.lstValidations.Clear();
                TestObj.dicParams.Clear();
                TestObj.dicParams.Add("SerialNumber", prmSerialNumber);
                TestObj.dicParams.Add("ConfirmSerialNumber", prmConfirmSerialNumber);
                TestObj.dicParams.Add("IsDiagnosticMode", prmIsDiagnosticMode.ToString());
                try
                {
                    // An exception from the test is kept on the test as a false result with its
                    // message, so one failing test does not abort the caller.
                    TestObj.OutIsPass = TestObj.RunTest();
                }
                catch (Exception ex)
                {
                    TestObj.OutIsPass = false;
                    TestObj.OutFriendlyErrorMessage = ex.Message;
                }
            }

            // Completion means every stored test has passed, not merely run. For example, with
            // seven tests where one is false or still null, the flag is false. An empty dictionary
            // gives true.
            this.IsAllTestsCompleted = this.DicTests.Values.All(e => e.OutIsPass == true);

            // This result is returned empty; callers read results through GetCurrentTestsProgress.
            return runTestResults;
        }

        /// <summary>
        /// הרצת כל הבדיקות
        /// </summary>
        /// <returns>  </returns>
        public clsRunTestsResults RunAllTests()
        {
            clsRunTestsResults runTestsResults = new clsRunTestsResults();

            //אתחול של תוצאות הבדיקות
            foreach (ITestable testObj in this.DicTests.Values)
            {
                // Clearing OutIsPass before the task starts lets a progress poll tell tests not
                // yet run (null) from finished ones. Validations and parameters are not reset
                // here, so each test sees whatever parameters the last RunTest left.
                testObj.OutIsPass = null;
            }

            this.IsAllTestsCompleted = false;
            // The method returns at once while the tests run one after another on a pool thread.
            // IsAllTestsCompleted turns true only when the loop ends, whatever the individual
            // results.
            Task.Factory.StartNew(() =>
            {
                this.IsAllTestsCompleted = false;
                //הרצת כל הבדיקות
                foreach (ITestable testObj in this.DicTests.Values)
                {
                    try
                    {
                        testObj.OutIsPass = testObj.RunTest();
                    }
                    catch (Exception ex)
                    {
                        testObj.OutIsPass = false;
                        testObj.OutFriendlyErrorMessage = ex.Message;
                    }
                }
                this.IsAllTestsCompleted = true;
            });

            return runTestsResults;
        }

        /// <summary>
        /// הפקת נתוני התקדמות בין הבדיקות
        /// </summary>
        /// <param name="prmIsInit"></param>
        /// <returns> תוצאות המצב </returns>
        public clsRunTestsResults GetCurrentTestsProgress(bool prmIsInit, bool prmIsDiagnosticMode)
        {
            // This is a snapshot copy, so the filter and reset below work on a fixed list while a
            // background run may still be updating the tests.
            List<ITestable> lstAllTests = this.DicTests.Values.ToList();
            if(prmIsDiagnosticMode)
            {
                // Tests in non-diagnostic groups, such as serial verification, are dropped.
                lstAllTests = lstAllTests.Where(e => e.TestGroupObj.IsDiagnosticMode == true).ToList();
            }

            //אתחול של תוצאות הבדיקות
            if (prmIsInit)
            {
                // Init resets only the listed tests, so in diagnostic mode the filtered-out tests
                // keep their old outcome. Each listed test gets a new validation list rather than
                // a cleared one.
                this.IsAllTestsCompleted = false;
                foreach (ITestable testObj in lstAllTests)
                {
                    testObj.OutIsPass = null;

                    //רשימת שגיאות הבדיקה
                    testObj.lstValidations = new List<clsValidationNotification>();
                }
            }

            // TotalPass and TotalFail on the result are computed from this list each time they are
            // read.
            return new clsRunTestsResults() { IsAllTestsCompleted = IsAllTestsCompleted, LstTestsResults = lstAllTests };
        }
        #endregion
    }
    #endregion
}
