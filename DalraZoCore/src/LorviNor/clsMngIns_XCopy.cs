/*
 * Copies a folder tree by running the Windows xcopy command with redirected output and judges
 * success by its error stream. Execute resets IsSucceed to true, starts xcopy hidden without the
 * shell, reads both streams asynchronously and waits for exit. Any non-empty line on standard
 * error sets IsSucceed to false. Every error-stream line, empty or not, is added to LstLogErrorMsg
 * and to the LorviNor log.
 */
using System.Collections.Generic;
using System.Diagnostics;

namespace DalraZo.Core.LorviNor
{
    public class clsMngIns_XCopy
    {
        string _sourcePathh;
        string _targetPath;
        string _argsStr;

        public bool IsSucceed { get; private set; }
        /// <summary>
        /// Execute does not clear this list, so messages build up across repeated calls on one
        /// instance.
        /// </summary>
        public List<string> LstLogErrorMsg { get; set; }

        public clsMngIns_XCopy(string prmSourcePath, string prmTargetPath)
        {
            _sourcePathh = prmSourcePath;
            _targetPath = prmTargetPath;
            LstLogErrorMsg = new List<string>();
        }

        public bool Execute()
        {
            IsSucceed = true;

            Process proc = new Process();
            ProcessStartInfo info = new ProcessStartInfo();
            info.RedirectStandardOutput = true;
            info.RedirectStandardError = true;
            info.WindowStyle = ProcessWindowStyle.Hidden;

            info.FileName = "xcopy";
            info.UseShellExecute = false;

            proc.ErrorDataReceived += new DataReceivedEventHandler(proc_ErrorDataReceived);

            // Switches: /f shows full file names, /e and /s include subfolders (empty ones too),
            // /i treats the target as a folder, /r overwrites read-only files, /y skips overwrite
            // prompts and /c keeps going after errors.
            string argsStr = string.Format("{0} {1} /f /e /i /r /y /s /c", quotePath(_sourcePathh), quotePath(_targetPath));
            _argsStr = argsStr;

            info.Arguments = argsStr;

            proc.StartInfo = info;
            try
            {
                proc.Start();

                // Standard output has no handler but is still read, so a full output pipe cannot
                // stall xcopy.
                proc.BeginOutputReadLine();
                proc.BeginErrorReadLine();
                // With asynchronous reading, this overload also waits until the redirected streams
                // reach their end, so all error lines are handled before IsSucceed is returned.
                proc.WaitForExit();
            }
            finally
            {
                proc.Dispose();
            }

            return IsSucceed;
        }

        static string quotePath(string prmPath)
        {
            string path = (prmPath ?? string.Empty).Replace("\"", string.Empty);
            if (path.EndsWith("\\"))
            {
                // A trailing backslash would escape the closing quote on the command line, so it
                // is doubled: D:\data\ becomes "D:\data\\".
                path += "\\";
            }
            return "\"" + path + "\"";
        }

        void proc_ErrorDataReceived(object sender, DataReceivedEventArgs e)
        {
            // The stream's final callback carries null Data. Such null or empty lines are logged
            // but do not mark a failure.
            bool isIgnore = string.IsNullOrEmpty(e.Data);
            string errorMsg = string.Format("*Error: clsAction_CopyFolders.ErrorDataReceived --> argsStr: '{0}', isIgnore: '{1}', error message: {2}", _argsStr, isIgnore, e.Data);

            if (!isIgnore)
            {
                IsSucceed = false;
                errorMsg = "******" + errorMsg;

                LstLogErrorMsg.Add(errorMsg);
                clsMngStat_LorviNor.LogManagerObj.AddInfoMessageToLog(errorMsg);
            }
            else
            {
                LstLogErrorMsg.Add(errorMsg);
                clsMngStat_LorviNor.LogManagerObj.AddInfoMessageToLog(errorMsg);
            }
        }
    }
}
