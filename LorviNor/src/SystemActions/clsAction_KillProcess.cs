/*
 * Kills every process with the given name. It can spare processes whose command line, read through
 * a WMI Win32_Process query, contains any of the excluded strings, ignoring case. Any exception
 * logs a user message with the process name and is rethrown. The first failure ends the loop, so
 * later processes are left running.
 */
using LorviNor.Classes;
using LorviNor.Enums;
using LorviNor.Interfaces;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Management;
using System.Text;



namespace LorviNor.SystemActions
{
    internal class clsAction_KillProcess : ISystemAction
    {
        #region ISystemAction Members

        public string ActionName
        {
            get
            {
                return "KillProcess";
            }
        }

        /// <summary>
        /// Called with no exclusions, the params array is empty and every process with that name is
        /// killed.
        /// </summary>
        public clsSystemActionResult Execute(string prmProcessName, string prmUserLogMessage = null, params string[] prmArgumentsToExclude)
        {
            clsSystemActionResult systemActionResultObj = new clsSystemActionResult();

            if (!string.IsNullOrWhiteSpace(prmUserLogMessage))
            {
                clsLogMessage logMessageObj = new clsLogMessage(prmUserLogMessage);
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
            }

            try
            {

                var killProcesses = new List<Process>();
                if (prmArgumentsToExclude != null && prmArgumentsToExclude.Length > 0)
                {
                    // GetProcessesByName already filters by name. The Where clause repeats an
                    // exact, case-sensitive comparison before the exclusion test.
                    killProcesses = Process.GetProcessesByName(prmProcessName).Where(ee => ee.ProcessName == prmProcessName && IsExistsInCommandLine(ee, prmArgumentsToExclude) == false).ToList();
                }
                else
                {
                    killProcesses = Process.GetProcessesByName(prmProcessName).Where(ee => ee.ProcessName == prmProcessName).ToList();
                }

                foreach (var killProcess in killProcesses)
                {
                    killProcess.Kill();
                }
            }
            catch (Exception)
            {
                Dictionary<string, string> dicParams = new Dictionary<string, string>();
                dicParams.Add("[ph_ProcessName]", prmProcessName);
                clsLogMessage logMessageObj = new clsLogMessage("AP_LorviNor_Unable_To_Kill_Process", dicParams, eLogStatus.Fail);
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
                throw;
            }

            return systemActionResultObj;
        }

        /// <summary>
        /// Returns true if any exclusion appears anywhere in the command line, ignoring case. For
        /// example, a command line "app.exe -Service" with exclusion "-service" matches, so that
        /// process is kept. If the WMI query fails, the command line is empty, nothing matches, and
        /// the process is killed.
        /// </summary>
        private bool IsExistsInCommandLine(Process process, string[] prmArgumentsToExclude)
        {
            bool result = false;
            var commandLine = new StringBuilder();
            try
            {
                using (var searcher = new ManagementObjectSearcher($"SELECT CommandLine FROM Win32_Process WHERE ProcessId = {process.Id}"))
                using (var objects = searcher.Get())
                    foreach (var @object in objects)
                        commandLine.AppendFormat("{0} ", @object["CommandLine"]);
            }
            catch
            {
            }

            string cl = commandLine.ToString().ToLower();

            foreach (string item in prmArgumentsToExclude)
            {
                if (cl.IndexOf(item.ToLower()) != -1)
                {
                    result = true;
                    break;
                }
            }

            return result;
        }

        #endregion
    }
}
