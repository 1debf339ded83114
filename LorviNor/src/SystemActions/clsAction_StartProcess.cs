/*
 * Launches an executable through the shell with its own folder as the working directory, loading
 * the user profile, and with optional arguments. It does not wait for the program to finish. A
 * missing file writes a user log line with Pass status and does not throw. A start failure logs
 * with Pass status and rethrows. The caller's log message is written only after a successful
 * start. IsSucceed is not set.
 */
using LorviNor.Classes;
using LorviNor.Enums;
using LorviNor.Interfaces;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;


namespace LorviNor.SystemActions
{
    public class clsAction_StartProcess : ISystemAction
    {
        #region ISystemAction Members

        public string ActionName
        {
            get
            {
                return "StartProcess";
            }
        }

        public clsSystemActionResult Execute(string prmFilename, string prmUserLogMessage, string prmCommandLineArguments = null)
        {
            clsSystemActionResult systemActionResultObj = new clsSystemActionResult();
            FileInfo fileInfo = new FileInfo(prmFilename);
            try
            {
                if (fileInfo.Exists)
                {
                    ProcessStartInfo processInfoObj = new ProcessStartInfo(prmFilename);
                    // Relative paths used by the started program resolve against the executable's
                    // own folder rather than this process's current directory.
                    processInfoObj.WorkingDirectory = Path.GetDirectoryName(prmFilename);
                    processInfoObj.UseShellExecute = true;
                    processInfoObj.LoadUserProfile = true;
                    processInfoObj.WindowStyle = ProcessWindowStyle.Normal;

                    // Blank or whitespace arguments are ignored, so the program starts with no
                    // arguments.
                    if (!string.IsNullOrWhiteSpace(prmCommandLineArguments))
                    {
                        processInfoObj.Arguments = prmCommandLineArguments;
                    }

                    Process.Start(processInfoObj);
                    
                    if (!string.IsNullOrWhiteSpace(prmUserLogMessage))
                    {
                        clsLogMessage logMessageObj = new clsLogMessage(prmUserLogMessage);
                        clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
                    }
                }
                else
                {
                    Dictionary<string, string> dicParams = new Dictionary<string, string>();
                    dicParams.Add("[ph_FileName]", prmFilename);
                    clsLogMessage logMessageObj = new clsLogMessage("AP_LorviNor_Process_Path_Does_Not_Exist", dicParams, eLogStatus.Pass);
                    clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
                }
            }
            catch (Exception)
            {
                Dictionary<string, string> dicParams = new Dictionary<string, string>();
                dicParams.Add("[ph_FileName]", prmFilename);
                clsLogMessage logMessageObj = new clsLogMessage("AP_LorviNor_Unable_To_Start_Process", dicParams, eLogStatus.Pass);
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
                throw;
            }

            return systemActionResultObj;
        }


        #endregion
    }
}
