/*
 * Changes the display name of a Windows service. UpdateServiceDisplayName first looks the service
 * up through WMI by name and returns quietly if no Win32_Service matches. For each match it opens
 * the service through the Service Control Manager and calls ChangeServiceConfig, which alters only
 * the display name. The manager handle is closed once the service handle is obtained, and the
 * service handle is closed in a finally block after the change.
 */
using System;
using System.Runtime.InteropServices;
using System.Management;

namespace CommunicatorIICommon
{
	public class WMIServiceChangeName
	{
        [DllImport ("advapi32.dll", SetLastError=true)]
        private static extern bool LogonUser (string lpUsername, string lpDomain, 
			string lpPassword, int dwLogonType, int dwLogonProvider, out IntPtr phToken);

        [DllImport("advapi32.dll", SetLastError=true)]
        private static extern int ImpersonateLoggedOnUser(IntPtr hToken);
        
        [DllImport("advapi32.dll")] 
        private static extern IntPtr OpenSCManager(string lpMachineName, string  lpDatabaseName, int dwDesiredAccess);

        [DllImport("advapi32.dll")]
        private static extern IntPtr OpenService(IntPtr hSCManager, 
			string lpServiceName, int dwDesiredAccess); 

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool CloseServiceHandle(IntPtr hSCObject);

        [DllImport("advapi32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
        public static extern bool ChangeServiceConfig(IntPtr hService, uint nServiceType,
            uint nStartType, uint nErrorControl, string lpBinaryPathName,
            string lpLoadOrderGroup, IntPtr lpdwTagId,
            [In] char[] lpDependencies, string lpServiceStartName,
            string lpPassword, string lpDisplayName);

        private const int LOGON32_LOGON_NEW_CREDENTIALS = 9;
        private const int LOGON32_PROVIDER_WINNT50 = 3;
        private const int SERVICE_ALL_ACCESS = 983551;
        private const int SC_MANAGER_ALL_ACCESS = 983103;
        private const uint SERVICE_NO_CHANGE = 0xFFFFFFFF;
        private const uint SERVICE_WIN32_OWN_PROCESS = 0x00000010;
        private const uint SERVICE_INTERACTIVE_PROCESS = 0x00000100;

        public static void UpdateServiceDisplayName(String serviceName, String newDisplayName) {
            ManagementScope scope = null;

            // Escapes backslashes before apostrophes so the name fits inside a quoted WQL literal;
            // for example a'b becomes a\'b, and a null name becomes an empty string.
            string escapedName = (serviceName ?? String.Empty).Replace("\\", "\\\\").Replace("'", "\\'");
            ObjectQuery q = new ObjectQuery(String.Format("SELECT * FROM Win32_Service WHERE Name = '{0}'", escapedName));
            using (ManagementObjectSearcher mos = new ManagementObjectSearcher(scope, q))
            using (ManagementObjectCollection services = mos.Get())
            {
                // With no matching service, nothing is changed and no exception is thrown.
                if (services.Count == 0) return;

                foreach (ManagementObject service in services)
                {
                    // Passes the original serviceName rather than data from the WMI object, so
                    // every match leads to the same SCM update.
                    SetServiceDisplayName(serviceName, newDisplayName);
                    service.Dispose();
                }
            }
        }

        private static void SetServiceDisplayName(string name, string dispName)
        {
            IntPtr hSCMngr = OpenService("", "", name);
            if (hSCMngr == IntPtr.Zero)
                throw new InvalidOperationException("Unable to open service " + name);

            try
            {
                // SERVICE_NO_CHANGE and the null arguments keep service type, start type, error
                // control, binary path, group, dependencies and account as they are; only the
                // display name is set.
                if (!ChangeServiceConfig(hSCMngr,
                            SERVICE_NO_CHANGE,
                            SERVICE_NO_CHANGE,
                            SERVICE_NO_CHANGE,
                            null,
                            null,
                            IntPtr.Zero,
                            null,
                            null,
                            null,
                            dispName))
                    throw new System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error());
            }
            finally
            {
                CloseServiceHandle(hSCMngr);
            }
        }
        
        /// <summary>
        /// Opens the local SCM with full access, then the named service; returns IntPtr.Zero if
        /// either step fails, otherwise a service handle the caller must close.
        /// </summary>
        private static IntPtr OpenService(string userName, string password, string serviceName) { 
            IntPtr hSCMngr = IntPtr.Zero;
            IntPtr hService = IntPtr.Zero;

            hSCMngr = OpenSCManager( "", null, SC_MANAGER_ALL_ACCESS);
            if (hSCMngr == IntPtr.Zero)
                return IntPtr.Zero;

            hService = OpenService(hSCMngr, serviceName, SERVICE_ALL_ACCESS);
            // The manager handle is not needed once the service handle exists, so it is released
            // here.
            CloseServiceHandle(hSCMngr);
            if (hService == IntPtr.Zero)
                return IntPtr.Zero;

            return hService;

            }
	}
}
