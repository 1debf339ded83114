/*
 * Creates a folder, including any missing parent folders, when it does not already exist, after
 * writing an optional user log line. An existing folder is left untouched. The returned result's
 * IsSucceed is not set here.
 */
using LorviNor.Classes;
using LorviNor.Enums;
using LorviNor.Interfaces;
using System.IO;


namespace LorviNor.SystemActions
{
    public class clsAction_CreateFolder : ISystemAction
    {
        #region ISystemAction Members

        public string ActionName
        {
            get
            {
                return "CreateFolder";
            }
        }

        public clsSystemActionResult Execute(string prmFolderPath, string prmUserLogMessage)
        {
            clsSystemActionResult systemActionResultObj = new clsSystemActionResult();

            if (!string.IsNullOrWhiteSpace(prmUserLogMessage))
            {
                clsLogMessage logMessageObj = new clsLogMessage(prmUserLogMessage);
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
            }

            DirectoryInfo directoryInfoObj = new DirectoryInfo(prmFolderPath);

            if (!directoryInfoObj.Exists)
            {
                directoryInfoObj.Create();
            }

            return systemActionResultObj;

        }

        #endregion
    }
}
