/*
 * Copies a file or a folder tree using xcopy in a hidden child process. When the source is an
 * existing file whose parent directory equals the target's parent directory, File.Copy overwrites
 * the target directly instead. Any line xcopy writes to its error stream is logged and flags a
 * critical error on the global object, but the returned result still reports success. The fields
 * keep the last paths and the xcopy arguments so that the error handler can include them in its
 * log line.
 */
using LorviNor.Classes;
using LorviNor.Enums;
using LorviNor.Interfaces;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace LorviNor.SystemActions
{
    internal class clsAction_CopyFiles : ISystemAction
    {
        string _sourcePath;
        string _targetPath;
        /// <summary>
        /// Stays null when the File.Copy branch handles the copy, because xcopy never starts in
        /// that case.
        /// </summary>
        string _argsStr;

        #region ISystemAction Members

        public string ActionName
        {
            get
            {
                return "CopyFiles";
            }
        }

        /// <summary>
        /// IsSucceed is always true when this returns. xcopy errors are reported only through the
        /// critical-error flag, and exceptions from File.Copy or process start propagate to the
        /// caller.
        /// </summary>
        public clsSystemActionResult Execute(string prmSourcePath, string prmTargetPath, string prmUserLogMessage)
        {
            clsSystemActionResult systemActionResultObj = new clsSystemActionResult();
            _sourcePath = prmSourcePath;
            _targetPath = prmTargetPath;

            if (!string.IsNullOrWhiteSpace(prmUserLogMessage))
            {
                clsLogMessage logMessageObj = new clsLogMessage(prmUserLogMessage);
                logMessageObj.TechnicalDetails = string.Format("prmSourcePath: '{0}', prmTargetPath: '{1}'", prmSourcePath, prmTargetPath);
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
            }

            copySourceToTarget(prmSourcePath, prmTargetPath);

            systemActionResultObj.IsSucceed = true;

            return systemActionResultObj;
        }

        #endregion

        private void copySourceToTarget(string prmSrcPath, string prmTargetPath)
        {
            bool isFileExists = prmSrcPath.Contains("VersionInfo.json");

            // Trimming matters for Path.GetDirectoryName in the helper. For "C:\a\b\" it returns
            // "C:\a\b", but for "C:\a\b" it returns the parent "C:\a".
            if (prmSrcPath.EndsWith(@"\"))
            {
                prmSrcPath = prmSrcPath.Substring(0, prmSrcPath.Length - 1);
            }

            if (prmTargetPath.EndsWith(@"\"))
            {
                prmTargetPath = prmTargetPath.Substring(0, prmTargetPath.Length - 1);
            }

            Process proc = new Process();

            ProcessStartInfo procInfo = new ProcessStartInfo();
            // Only ErrorDataReceived has a handler, so standard output is read and discarded. Both
            // streams are drained so that xcopy does not stall on a full pipe.
            procInfo.RedirectStandardOutput = true;
            procInfo.RedirectStandardError = true;
            procInfo.WindowStyle = ProcessWindowStyle.Hidden;
            procInfo.FileName = "xcopy";
            procInfo.UseShellExecute = false;
            proc.ErrorDataReceived += proc_ErrorDataReceived;

            // When the helper has already copied the file, the process object is disposed without
            // ever being started.
            if (!resolveOnlyOneFileInTheSameDirectory(prmSrcPath, prmTargetPath))
            {
                // These xcopy switches copy subfolders including empty ones (/s /e), treat the
                // target as a folder (/i), overwrite read-only files (/r), skip prompts (/y),
                // continue after errors (/c) and list each file (/f).
                string argsStr = string.Format(@"""{0}"" ""{1}"" /f /e /i /r /y /s /c", prmSrcPath, prmTargetPath);
                _argsStr = argsStr;
                procInfo.Arguments = argsStr;
                proc.StartInfo = procInfo;
                proc.Start();

                proc.BeginOutputReadLine();
                proc.BeginErrorReadLine();
                // With asynchronous reads active, the parameterless WaitForExit also waits for
                // both streams to reach end of file, so every error line is handled before
                // Dispose.
                proc.WaitForExit();
            }

            proc.Dispose();
        }

        /// <summary>
        /// In case the source and target directory are the same, and only 1 source file
        /// </summary>
        /// <param name="prmSrcPath"></param>
        /// <param name="prmTargetPath"></param>
        /// <returns></returns>
        static private bool resolveOnlyOneFileInTheSameDirectory(string prmSrcPath, string prmTargetPath)
        {
            bool isHandled = false;

            // For example, source C:\data\a.txt and target C:\data\b.txt share C:\data, so
            // File.Copy runs. A folder source fails File.Exists and goes to xcopy. The directory
            // comparison ignores case.
            string srcDirectory = Path.GetDirectoryName(prmSrcPath);
            string targetDirectory = Path.GetDirectoryName(prmTargetPath);

            if (srcDirectory.ToLower() == targetDirectory.ToLower())
            {
                if(File.Exists(prmSrcPath))
                {
                    isHandled = true;
                    File.Copy(prmSrcPath, prmTargetPath,true);
                }
            }

            return isHandled;
        }

        /// <summary>
        /// Runs once per error line, and once more with null Data when the stream closes. Only
        /// non-empty lines set the critical error; the final null call is logged without the
        /// prefix.
        /// </summary>
        void proc_ErrorDataReceived(object sender, DataReceivedEventArgs e)
        {
            bool isIgnore = string.IsNullOrEmpty(e.Data);
            string errorMessage = string.Format("*Error: clsAction_CopyFiles.ErrorDataReceived --> argsStr: '{0}', isIgnore: '{1}', error message: {2}", _argsStr, isIgnore,e.Data);
            if (!isIgnore)
            {
                errorMessage = "******" + errorMessage;
                clsLorviNorAPI.LogManagerObj.AddInfoMessageToLog(errorMessage);
                clsGlobals.CurrentLorviNorObj.SetCriticalError();
            }
            else
            {
                clsLorviNorAPI.LogManagerObj.AddInfoMessageToLog(errorMessage);
            }
        }
    }
}
