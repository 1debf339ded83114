/*
 * Changes the display name of a Windows service on the local machine. UpdateServiceDisplayName
 * first uses WMI to check that a service with the given name exists. SetServiceDisplayName then
 * opens that service through the service control manager and calls ChangeServiceConfig so that
 * only the display name changes. The OpenService helper returns a service handle that the caller
 * must close.
 */
using System.Management;
using System.Runtime.InteropServices;

namespace SMSEmailSenderCommon
{
    public class WMIServiceAPI
    {
        #region API Definitions

        // dwLogonType
        private const int LOGON32_LOGON_NEW_CREDENTIALS = 9;
        // dwLogonProvider
        private const int LOGON32_PROVIDER_WINNT50 = 3;
        //sc_manager
        private const int SERVICE_ALL_ACCESS = 0xf01ff;
        //sc_manager_all_access 
        private const int SC_MANAGER_ALL_ACCESS = 0xf003f;
        //DWORD dwServiceType
        private const uint SERVICE_NO_CHANGE = 0xFFFFFFFF;
        private const uint SERVICE_WIN32_OWN_PROCESS = 0x00000010;
        private const uint SERVICE_INTERACTIVE_PROCESS = 0x00000100;

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool LogonUser(string lpUsername, string lpDomain, string lpPassword, int dwLogonType, int dwLogonProvider, out System.IntPtr phToken);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern int ImpersonateLoggedOnUser(System.IntPtr hToken);

        [DllImport("advapi32.dll")]
        private static extern System.IntPtr OpenSCManager(string lpMachineName, string lpDatabaseName, int dwDesiredAccess);

        [DllImport("advapi32.dll")]
        private static extern System.IntPtr OpenService(System.IntPtr hSCManager, string lpServiceName, int dwDesiredAccess);

        /// <summary>
        /// SetLastError lets a failed change be read with Marshal.GetLastWin32Error, and
        /// CharSet.Unicode marshals the strings as wide characters.
        /// </summary>
        [DllImport("advapi32.dll", SetLastError = true, CharSet = CharSet.Unicode)]
        public static extern bool ChangeServiceConfig(System.IntPtr hService, uint nServiceType, uint nStartType, uint nErrorControl, string lpBinaryPathName, string lpLoadOrderGroup, System.IntPtr lpdwTagId, [In] char[] lpDependencies, string lpServiceStartName, string lpPassword, string lpDisplayName);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool CloseServiceHandle(System.IntPtr hSCObject);

        #endregion

        /// <summary>
        /// Returns quietly when no service matches, while failures to open or reconfigure the
        /// service surface as exceptions.
        /// </summary>
        public static void UpdateServiceDisplayName(string serviceName, string newDisplayName)
        {
            // Define a query to search for a service
            var escapedName = (serviceName ?? string.Empty).Replace("\\", "\\\\").Replace("'", "\\'");
            // Backslashes and single quotes are escaped for the WQL string literal, so a name like
            // a'b is queried as 'a\'b'. A null name is queried as an empty string.
            var query = new ObjectQuery($"SELECT * FROM Win32_Service WHERE Name = '{escapedName}'");

            // Execute the query using a ManagementObjectSearcher
            using (var searcher = new ManagementObjectSearcher(null, query))
            using (var services = searcher.Get())
            {
                //Service is not installed when empty
                if (services.Count == 0)
                    return;

                // Iterate over all found services
                foreach (ManagementObject service in services)
                {
                    // The change is made by name through the service control manager, not through
                    // the WMI object, which only confirms that the service exists.
                    SetServiceDisplayName(serviceName, newDisplayName);

                    // Dispose of the service object                
                    service.Dispose();
                }
            }
        }

        /// <summary>
        /// Throws InvalidOperationException if the service cannot be opened, and Win32Exception
        /// with the system error code if the update fails.
        /// </summary>
        private static void SetServiceDisplayName(string name, string dispName)
        {
            // create system pointer             
            // call the OpenService using the system pointer             
            System.IntPtr service = OpenService("", "", name);
            if (service == System.IntPtr.Zero)
                throw new System.InvalidOperationException($"Unable to open service '{name}'.");
            // SERVICE_NO_CHANGE for the type, start type and error control, and null for the other
            // strings, leave those settings as they are, so only the display name is written.
            bool changed = ChangeServiceConfig(service, SERVICE_NO_CHANGE, SERVICE_NO_CHANGE, SERVICE_NO_CHANGE, null, null, System.IntPtr.Zero, null, null, null, dispName);
            // The error is read before CloseServiceHandle runs, because that call can overwrite
            // the last error code.
            int error = Marshal.GetLastWin32Error();
            CloseServiceHandle(service);
            if (!changed)
                throw new System.ComponentModel.Win32Exception(error);
        }

        /// <summary>
        /// Returns IntPtr.Zero when either the manager or the service cannot be opened. A non-zero
        /// handle belongs to the caller.
        /// </summary>
        private static System.IntPtr OpenService(string userName, string password, string serviceName)
        {
            System.IntPtr service_manager = System.IntPtr.Zero;
            System.IntPtr service = System.IntPtr.Zero;


            // An empty machine name targets the local computer, and a null database name selects
            // the active service database.
            service_manager = OpenSCManager("", null, SC_MANAGER_ALL_ACCESS);
            if (service_manager == System.IntPtr.Zero)
                return System.IntPtr.Zero;

            service = OpenService(service_manager, serviceName, SERVICE_ALL_ACCESS);
            // The manager handle can be closed here because the service handle stays valid on its
            // own.
            CloseServiceHandle(service_manager);

            if (service == System.IntPtr.Zero)
                return System.IntPtr.Zero;
            
            return service;
        }
    }
}
