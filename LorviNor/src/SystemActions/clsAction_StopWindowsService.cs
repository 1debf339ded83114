/*
 * Stops a Windows service found through a WMI Win32_Service query by name or executable path, both
 * compared ignoring case. It then waits with no timeout until the service reports Stopped. If no
 * service matches, or stopping throws, and the executable file exists, it kills the first process
 * whose name equals the executable's file name and reports success. Otherwise the error is written
 * to the log file and the user log, then rethrown.
 */
using LorviNor.Classes;
using LorviNor.Interfaces;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using System.ServiceProcess;

namespace LorviNor.SystemActions
{
    public class clsAction_StopWindowsService : ISystemAction
    {
        #region ISystemAction Members

        public string ActionName
        {
            get
            {
                return "StopWindowsService";
            }
        }

        public clsSystemActionResult Execute(string prmServiceName, string prmServiceFullExePath)
        {
            clsSystemActionResult systemActionResultObj = new clsSystemActionResult();

            ManagementObjectSearcher mos = new ManagementObjectSearcher("SELECT * FROM Win32_Service");
            ManagementObjectCollection moc = mos.Get();
            ServiceController serviceObj = null;
            // Each ManagementObject is disposed as the loop advances, including when the loop ends
            // with break.
            foreach (ManagementObject mo in moc)
            using (mo)
            {
                string queryServicetName = mo["Name"] as string;
                string queryExePath = mo["PathName"] as string;

                // PathName holds the service's full command text, which can include quotes and
                // arguments, so a path match needs identical text. For example, "\"C:\svc\a.exe\"
                // -x" does not equal C:\svc\a.exe.
                if (queryServicetName.ToLower() == prmServiceName.ToLower() || queryExePath.ToLower() == prmServiceFullExePath.ToLower())
                {
                    serviceObj = new ServiceController(queryServicetName);
                    break;
                }
            }
            moc.Dispose();
            mos.Dispose();

            try
            {
                try
                {
                    if (serviceObj != null)
                    {
                        clsLogMessage logMessageObj = new clsLogMessage("AP_LorviNor_Stopping_Windows_Service", new Dictionary<string, string> { { "{0}", serviceObj.DisplayName } });
                        clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
                        serviceObj.Stop();
                        // Without a timeout, this blocks until the service actually reaches
                        // Stopped.
                        serviceObj.WaitForStatus(ServiceControllerStatus.Stopped);
                        systemActionResultObj.IsSucceed = true;
                    }
                    else
                    {
                        throw new Exception($"Service {prmServiceName} was not found.");
                    }
                }
                catch
                {
                    if (File.Exists(prmServiceFullExePath))
                    {
                        // For example, C:\svc\Agent.exe matches processes named agent in any case.
                        // Only the first match is killed.
                        Process process = Process.GetProcesses().Where(ee => ee.ProcessName.ToLower() == Path.GetFileNameWithoutExtension(prmServiceFullExePath).ToLower()).FirstOrDefault();
                        if (process != null)
                        {
                            clsLogMessage logMessageObj = new clsLogMessage("AP_LorviNor_Stopping_Windows_Service", new Dictionary<string, string> { { "{0}", prmServiceName } });
                            clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
                            process.Kill();
                            process.WaitForExit();
                        }
                        // Success is reported even when no matching process was running.
                        systemActionResultObj.IsSucceed = true;
                    }
                    else
                    {
                        // Only the missing-executable case rethrows, and the outer catch then logs
                        // that error.
                        throw;
                    }
                }
            }
            catch (Exception ex)
            {
                clsGlobals.CurrentLorviNorObj.WriteLogMessageToLogFile(ex.ToString());
                clsLogMessage logMessageObj = new clsLogMessage("AP_LorviNor_Fail_To_Stop_Windows_Service", new Dictionary<string, string> { { "{0}", prmServiceName } });
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
                throw;
            }
            finally
            {
                // The controller is disposed on every path; it is still null when no service
                // matched.
                serviceObj?.Dispose();
            }

            return systemActionResultObj;
        }

        #endregion
    }
}
