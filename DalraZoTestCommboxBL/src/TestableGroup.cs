/*
 * Describes a group of tests shown together: its ID, display and instruction language keys, a
 * diagnostic flag and the list of its tests. The list starts empty and is filled by the test base
 * constructor as each test is built with this group.
 */
using System.Collections.Generic;

namespace DalraZo.TestCommbox.BL
{
    #region TestableGroup

    /// <summary>
    /// טיפוס לתאור קבוצת בדיקה
    /// </summary>
    public class TestableGroup
    {
        #region Properties ------------------------------------------------------------

        /// <summary>
        /// מזהה חד ערכי של הבדיקות
        /// </summary>
        public int TestGroupID { get; set; }
        public string TestGroupName { get; set; }
        public string InstructionsLanguageKey { get; set; }
        public List<ITestable> LstTests { get; set; }

        /// <summary>
        /// Read by the progress query to keep only the tests of diagnostic groups when diagnostic
        /// mode is requested.
        /// </summary>
        public bool IsDiagnosticMode { get; set; }
        #endregion

        #region Constructor -----------------------------------------------------------
        public TestableGroup(int prmTestGroupID, string prmTestGroupName, string prmInstructionsLanguageKey)
        {
            this.LstTests = new List<ITestable>();
            this.TestGroupID = prmTestGroupID;
            this.TestGroupName = prmTestGroupName;
            this.InstructionsLanguageKey = prmInstructionsLanguageKey;
        }
        public TestableGroup(int prmTestGroupID, string prmTestGroupName, string prmInstructionsLanguageKey, bool prmIsDiagnosticMode) : this(prmTestGroupID, prmTestGroupName, prmInstructionsLanguageKey)
        {
            this.IsDiagnosticMode = prmIsDiagnosticMode;            
        }
        #endregion
    }
    #endregion
}
