using System;
using System.Collections.Generic;
using DalraZo.Helpers.Validation;

namespace DalraZo.TestCommbox.BL
{
    #region ITestable

    /// <summary>
    /// ממשק לטיפול בבדיקות
    /// </summary>
    public interface ITestable
    {
        /// <summary>
        /// מזהה חד ערכי של הבדיקה
        /// </summary>
        int TestID { get; set; }

        /// <summary>
        /// שם הבדיקה
        /// </summary>
        string TestName { get; set; }

        /// <summary>
        /// טיפוס הקבוצה
        /// </summary>
        TestableGroup TestGroupObj { get; set; }

        /// <summary>
        /// מיקום בקבוצת הבהקות
        /// </summary>
        int Index { get; }

        /// <summary>
        /// סך הבדיקות
        /// </summary>
        int NumOfGroupTests { get; }

        

        /// <summary>
        /// פרמטרים לבדיקה
        /// </summary>
        Dictionary<string, string> dicParams { get; set; }

        /// <summary>
        /// רשימת שגיאות הבדיקה
        /// </summary>
        List<clsValidationNotification> lstValidations { get; set; }

        /// <summary>
        /// האם עבר בהצלחה
        /// </summary>
        bool? OutIsPass { get; set; }

        /// <summary>
        /// הודעת שגיאה ידידותית
        /// </summary>
        string OutFriendlyErrorMessage { get; set; }

        /// <summary>
        /// אובייקט חריגה
        /// </summary>
        Exception OutExceptionObj { get; set; }

        /// <summary>
        /// הרצת הבדיקה
        /// </summary>    
        /// <returns></returns>
        bool? RunTest();
    }
    #endregion
}
