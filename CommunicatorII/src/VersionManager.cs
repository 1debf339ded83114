/*
 * Records the versions of several installed services and of one running executable in the
 * hardware-profile table. updateDBWithFullServiceName runs a background task that works in passes.
 * In each pass it looks each service up by name through WMI with FindFullServiceDisplayName, cuts
 * the service name off the front of its display name, stores the rest, and then pushes the profile
 * to the web app. Services already recorded are skipped on later passes. The gateway version comes
 * instead from GetGWProcessVersion's scan of service captions, and updateDBWithFullExecutableName
 * reads file versions from running processes.
 */
using System;
using System.Diagnostics;
using System.Management;
using System.ServiceProcess;
using System.Threading.Tasks;
using CommunicatorIICommon;


namespace CommunicatorII
{
    public static class VersionManager
    {
        /// <summary>
        /// With bIsRunningFromStartUp false, no pass sleeps, so all passes can run back to back.
        /// </summary>
        static public void updateDBWithFullServiceName(bool bIsRunningFromStartUp = true)
        {
            Task.Factory.StartNew(() =>
            {
                DbHardwareProfile mDbHardwareProfile = ObjectFactory.CreateType<DbHardwareProfile>();
                string servicename = string.Empty;

                // Six items each add to totalDone once, guarded by their flags, so a total of six
                // means all were recorded.
                const int countUntilExit = 6; // this is the number of service which we need to get the full service name
                const int maxPasses = 15; // a service that is not installed is never found: stop looking for it after these passes
                // The loop condition increments passes after each pass, so the body runs at most
                // 15 times. After the fifteenth pass, passes equals 15 and the loop stops even if
                // a service was never found; with bIsRunningFromStartUp true, that is about one
                // minute of sleeping.
                int passes = 0;
                bool bDoneSmsSender = false;
                bool bDonePushNotification = false;
                bool bDoneMobileToPosUpdater = false;
                bool bDoneCommII = false;
                bool bDoneGWCOM = false;
                bool bDoneParserUI = false;
                int totalDone = 0;

                try
                {
                    do
                    {
                        if (bIsRunningFromStartUp)
                        {
                            System.Threading.Thread.Sleep(4000);   // wait in order the services will be up and running
                        }

                        if (bDoneSmsSender == false)
                        {
                            servicename = FindFullServiceDisplayName("SmsSender");
                            if (servicename != string.Empty)
                            {
                                const string serv_prefix = "SmsSender";
                                // The stored version is the display name with the service name cut
                                // from its front: a display name SmsSender2.1 stores 2.1. Remove
                                // throws if the display name is shorter than the prefix, and the
                                // outer catch then ends all remaining passes.
                                mDbHardwareProfile.UpdateHardwareProfileTable("SmsSenderVersion", servicename.Remove(0, serv_prefix.Length));
                                totalDone++;
                                bDoneSmsSender = true;
                            }
                        }

                        if (bDonePushNotification == false)
                        {
                            servicename = FindFullServiceDisplayName("PushNotification");
                            if (servicename != string.Empty)
                            {
                                const string serv_prefix = "PushNotification";
                                mDbHardwareProfile.UpdateHardwareProfileTable("PushNotificationVersion", servicename.Remove(0, serv_prefix.Length));
                                totalDone++;
                                bDonePushNotification = true;
                            }
                        }

                        if (bDoneMobileToPosUpdater == false)
                        {
                            servicename = FindFullServiceDisplayName("WDTManagerService");
                            if (servicename != string.Empty)
                            {
                                const string serv_prefix = "WDTManagerService";
                                mDbHardwareProfile.UpdateHardwareProfileTable("WDTManagerVersion", servicename.Remove(0, serv_prefix.Length));
                                totalDone++;
                                bDoneMobileToPosUpdater = true;
                            }
                        }

                        if (bDoneCommII == false)
                        {
                            servicename = FindFullServiceDisplayName("CommunicatorII");
                            if (servicename != string.Empty)
                            {
                                string serv_prefix = "CommunicatorII";
                                mDbHardwareProfile.UpdateHardwareProfileTable("CommunicatorIIVersion", servicename.Remove(0, serv_prefix.Length));
                                totalDone++;
                                bDoneCommII = true;
                            }
                        }


                        // The gateway version is stored and counted on the first pass even when it
                        // comes back empty, so it is never retried.
                        if (bDoneGWCOM == false)
                        {
                            ErrorHandler.DebugMessage(">>>>>>>>>>>>>>>>>>>>>  Try to find service display name GWCOM_C1");
                            string gwcomVersion = string.Empty;
                            gwcomVersion = GetGWProcessVersion();
                            mDbHardwareProfile.UpdateHardwareProfileTable("GWCOMMVersion", gwcomVersion);
                            totalDone++;
                            bDoneGWCOM = true;
                        }

                        if (bDoneParserUI == false)
                        {
                            servicename = FindFullServiceDisplayName("VelvonoParser");
                            if (servicename != string.Empty)
                            {
                                // This prefix ends with a space, so the space that separates name
                                // and version is removed along with the name.
                                const string serv_prefix = "VelvonoParser ";
                                mDbHardwareProfile.UpdateHardwareProfileTable("ParserUIVersion", servicename.Remove(0, serv_prefix.Length));
                                totalDone++;
                                bDoneParserUI = true;
                            }
                        }

                        // The profile is pushed to the web app after every pass, including passes
                        // that found nothing new.
                        ClsConnectToWebApp.SetHardwareProfileToWebApp();                      
                    }
                    while (totalDone < countUntilExit && ++passes < maxPasses);
                }
                catch (Exception ex)
                {
                    // Any exception ends the task; versions already written stay in the table.
                    ErrorHandler.ProcessException(ex);
                }
            });
        }


        static string GetGWProcessVersion()
        {
            string version = string.Empty;
            string serviceName="";

            // Every installed service is queried through WMI in turn. The first caption containing
            // GWCOM_C1 wins and loses its GWCOM_C1_ prefix, so GWCOM_C1_2.3 yields 2.3; with no
            // match, the result stays empty.
            foreach (ServiceController service in ServiceController.GetServices())
            {
                ManagementObject wmiService;
                wmiService = new ManagementObject(new ManagementPath(string.Format("Win32_Service.Name='{0}'", service.ServiceName)));

                // A service whose caption cannot be read is skipped, and the scan goes on.
                try
                {
                    serviceName = wmiService["Caption"].ToString(); // the name here can be GWCOM_C1_1.0.0.49, fullName2 = GWCOM_C2_1.0.0.45   we need msStorm_1.0.0.369 , msStormC2_1.0.0.45   and GWCOM_C1_1.0.0.49 ]
                    if (serviceName.Contains("GWCOM_C1"))
                    {
                        version=serviceName.Replace("GWCOM_C1_","");
                        break;
                    }
                }
                catch (Exception)
                {
                    // there is cannot get name from ManagementObject we dont care
                }
            }
            return version;

        }

        static string FindFullServiceDisplayName(string strServiceName)
        {
            string strServiceDisplayName = string.Empty;
            try
            {
                // Returns the DisplayName of the matching service, or of the last one if several
                // match. No match or any error gives the empty string, which the caller reads as
                // not found yet.
                ObjectQuery wmiQuery = new ObjectQuery(string.Format("SELECT * FROM Win32_Service WHERE Name like '{0}'", strServiceName));
                using (ManagementObjectSearcher searchProcedure = new ManagementObjectSearcher(wmiQuery))
                using (ManagementObjectCollection procedureCollection = searchProcedure.Get())
                {
                if (procedureCollection.Count == 0)
                {
                    return strServiceDisplayName;
                }
                else
                {
                    foreach (ManagementObject service in procedureCollection)
                    {
                        strServiceDisplayName = service["DisplayName"].ToString();  //  Caption - fullName , DisplayName - msStormC2_1.0.0.45   
                    }
                }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
            }
            return strServiceDisplayName;
        }

        static public void updateDBWithFullExecutableName()
        {
            Task.Factory.StartNew(() =>
            {
                // Each process whose name contains ParserService writes its file version, as
                // major.minor.build.private, under ParserUIVersion. The service pass also writes
                // that key, so the last write is kept.
                Process[] processes = Process.GetProcesses();

                DbHardwareProfile mDbHardwareProfile = ObjectFactory.CreateType<DbHardwareProfile>();

                foreach (Process process in processes)
                {
                    if (process.ProcessName.Contains("ParserService"))
                    {
                        string version = process.MainModule.FileVersionInfo.FileMajorPart + "." + process.MainModule.FileVersionInfo.FileMinorPart + "." + process.MainModule.FileVersionInfo.FileBuildPart + "." + process.MainModule.FileVersionInfo.FilePrivatePart;
                        mDbHardwareProfile.UpdateHardwareProfileTable("ParserUIVersion", version);
                    }
                }
            });
        }
    }

}
