/*
 * Holds the shared state and bookkeeping for every concrete test: identity, group membership,
 * input parameters, collected validations and the outcome fields the runner writes. The main
 * constructor enrolls the test in its group's list, and Index and NumOfGroupTests are recomputed
 * from that list on each read. Subclasses implement only RunTest, which reads dicParams and
 * appends to lstValidations.
 */
using System;
using System.Collections.Generic;
using DalraZo.Helpers.Validation;

namespace DalraZo.TestCommbox.BL.TestTypes
{
    #region clsTestAbstract
    /// <summary>
    /// טיפוס מעטפת להבדקה
    /// </summary>
    [System.Runtime.Serialization.KnownType(typeof(TestComConnection)), System.Runtime.Serialization.KnownType(typeof(TestInternetConnection)), System.Runtime.Serialization.KnownType(typeof(TestIsLastVersion)), System.Runtime.Serialization.KnownType(typeof(TestSerialNumberVerification)), System.Runtime.Serialization.KnownType(typeof(TestVelvonoWebConnection))]
    public abstract class clsTestAbstract : ITestable
    {
        #region Properties ------------------------------------------------------------

        /// <summary>
        /// מזהה חד ערכי של הבדיקה
        /// </summary>
        public int TestID { get; set; }

        /// <summary>
        /// שם הבדיקה
        /// </summary>
        public string TestName { get; set; }

        /// <summary>
        /// טיפוס הקבוצה
        /// </summary>
        [System.Runtime.Serialization.IgnoreDataMember]
        public TestableGroup TestGroupObj { get; set; }

        /// <summary>
        /// מיקום בקבוצת הבהקות
        /// </summary>
        public int Index
        {
            get
            {
                int index = 0;

                if (TestGroupObj != null)
                {
                    // The position is 1-based and found by TestID; for example, the third test in
                    // the group gives 2 + 1 = 3. A test missing from the list, or one with no
                    // group, gives 0. When a group holds duplicate IDs, the first match is used.
                    index = TestGroupObj.LstTests.FindIndex(e => e.TestID == this.TestID) + 1;
                }

                return index;
            }
        }

        /// <summary>
        /// סך הבדיקות
        /// </summary>
        public int NumOfGroupTests
        {
            get
            {
                int num = 0;

                if (TestGroupObj != null)
                {
                    num = TestGroupObj.LstTests.Count;
                }

                return num;
            }
        }



        /// <summary>
        /// פרמטרים לבדיקה
        /// </summary>
        public Dictionary<string, string> dicParams { get; set; }

        /// <summary>
        /// האם נגמרה בהצלחה
        /// </summary>
        public bool IsSuccess => this.lstValidations.Count == 0;

        /// <summary>
        /// רשימת שגיאות הבדיקה
        /// </summary>
        public List<clsValidationNotification> lstValidations { get; set; }

        

        /// <summary>
        /// האם עבר בהצלחה
        /// </summary>
        public bool? OutIsPass { get; set; }

        /// <summary>
        /// הודעת שגיאה ידידותית
        /// </summary>
        public string OutFriendlyErrorMessage { get; set; }

        /// <summary>
        /// אובייקט חריגה
        /// </summary>
        public Exception OutExceptionObj { get; set; }
        #endregion


        #region Constructor -----------------------------------------------------------
        /// <summary>
        /// This constructor leaves dicParams and lstValidations null. The concrete tests call the
        /// other constructor instead.
        /// </summary>
        public clsTestAbstract() { }
        public clsTestAbstract(int prmTestID, string prmTestName, TestableGroup prmTestGroupObj)
        {
            this.TestID = prmTestID;
            this.TestName = prmTestName;
            this.TestGroupObj = prmTestGroupObj;
            // Each test built with a group is appended here, so the group's list and count include
            // every test constructed with it.
            if (this.TestGroupObj != null)
            {
                this.TestGroupObj.LstTests.Add(this);
            }
            // These lists are created after group enrollment, and nothing reads them in between.
            this.dicParams = new Dictionary<string, string>();
            this.lstValidations = new List<clsValidationNotification>();

        }
        #endregion
        #region Methods ---------------------------------------------------------------
        /// <summary>
        /// הרצת הבדיקה
        /// </summary>    
        /// <returns></returns>
        public abstract bool? RunTest();
        #endregion
    }
    #endregion
}
