/*
 * Carries progress state as settable properties with no logic of its own: a list of log lines,
 * five independent boolean flags and a target update description.
 */
using System.Collections.Generic;

using LorviNor.Classes;

namespace LorviNor.WebSite.BL
{
    public class clsMngIns_LorviNorProgress
    {      
        /// <summary>
        /// Defaults to null because there is no initializer, so callers must assign a list before
        /// adding lines.
        /// </summary>
        public List<clsLogLine> LstUserLogLines { get; set; }
        public bool IsCriticalError { get; set; }
        public bool IsUpgradeCompleted { get; set; }
        public bool IsUpgradeRunning { get; set; }
        public bool IsRollback { get; set; }
        public bool IsFirmwareUpdate { get; set; }
        public clsAvailableUpdate TargetVersionInfo { get; set; }
    }
}
