/*
 * Discovers, runs and records critical upgrades. InitCriticalLorviNors must run first: it stores
 * the API object, loads the saved history from the upgrade path, then instantiates each concrete
 * ICriticalUpgrade in the LorviNor assembly into a dictionary keyed by UpgradeVersion.
 * StartCriticalLorviNor finds an update by a key built from its version and device type and
 * executes it. On success it appends the update to the history, saves the JSON file, deletes the
 * progress folder and reboots. Loading and saving the shared history list lock
 * criticalUpgradeHistoryLocker.
 */
using Newtonsoft.Json;
using LorviNor.Classes;
using LorviNor.Enums;
using LorviNor.Interfaces;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LorviNor.CriticalUpgrades
{
    public static class clsMngState_LorviNorManager
    {
        public static List<clsAvailableUpdate> LstCriticalUpgradesHistory { get; set; }
        public static object criticalUpgradeHistoryLocker = new object();
        public static Dictionary<string, ICriticalUpgrade> dicCriticalUpdates { get; set; }
        private static clsLorviNorAPI lorviNorAPI { get; set; }

        public static void InitCriticalLorviNors(clsLorviNorAPI prmLorviNorAPI)
        {
            dicCriticalUpdates = new Dictionary<string, ICriticalUpgrade>();
            // Must be set before the history loads, because loading reads the upgrade path from
            // this object.
            lorviNorAPI = prmLorviNorAPI;
            loadCriticalUpgradeHistory();
            loadCriticalLorviNorsFromAssembly();
        }

        private static void loadCriticalLorviNorsFromAssembly()
        {
            // Scans only assemblies already loaded into the current AppDomain whose simple name is
            // LorviNor.
            foreach (Assembly item in AppDomain.CurrentDomain.GetAssemblies().Where(ee => ee.GetName().Name == "LorviNor").ToList())
            {
                try
                {
                    foreach (var type in item.GetTypes())
                    {
                        if (typeof(ICriticalUpgrade).IsAssignableFrom(type) && !type.IsInterface && !type.IsAbstract)
                        {
                            // Each implementing type needs a public parameterless constructor, or
                            // Activator.CreateInstance throws.
                            ICriticalUpgrade instance = Activator.CreateInstance(type) as ICriticalUpgrade;
                            // Two implementations with the same UpgradeVersion make Add throw; the
                            // catch rethrows, so initialization stops.
                            dicCriticalUpdates.Add(instance.UpgradeVersion, instance);
                        }
                    }
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        private static void loadCriticalUpgradeHistory()
        {
            lock (criticalUpgradeHistoryLocker)
            {
                LstCriticalUpgradesHistory = new List<clsAvailableUpdate>();

                // If the file does not exist, the list stays empty.
                string path = Path.Combine(lorviNorAPI.DicExternalParameters[eSystemActionParameter.UpgradePath].ToString(), "CriticalUpgradeHistory.json");

                if (File.Exists(path))
                {
                    LstCriticalUpgradesHistory = JsonConvert.DeserializeObject<List<clsAvailableUpdate>>(File.ReadAllText(path));
                }
            }
        }

        public static void StartCriticalLorviNor(clsAvailableUpdate prmSelectedAvailableUpdate)
        {
            // Example: FullVersionNumber 2.1.0 and DeviceTypeID 3 give key 2_1_0_3, which must
            // equal an implementation's UpgradeVersion. With no match, the method returns without
            // logging.
            string key = $"{prmSelectedAvailableUpdate.FullVersionNumber.Replace(".", "_")}_{prmSelectedAvailableUpdate.DeviceTypeID}";

            if (dicCriticalUpdates.ContainsKey(key))
            {
                var actionResult = dicCriticalUpdates[key].Execute(lorviNorAPI, prmSelectedAvailableUpdate);

                if (actionResult.IsSucceed)
                {
                    prmSelectedAvailableUpdate.InstallDT = DateTime.Now;
                    prmSelectedAvailableUpdate.IsInstalled = true;
                    LstCriticalUpgradesHistory.Add(prmSelectedAvailableUpdate);
                    var logMsg = new clsLogMessage("AP_LorviNor_Critical_Update_Succeed");
                    clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);
                    // The history is written before the restart, so the installed record survives
                    // the reboot.
                    SaveCriticalUpgradeHistory();

                    DirectoryInfo dir = new DirectoryInfo(clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString());

                    // Deletes the progress folder and everything under it.
                    if (dir.Exists)
                        dir.Delete(true);

                    restartCombox();
                }
                else
                {
                    var logMsg = new clsLogMessage("AP_LorviNor_Critical_Update_Failed");
                    clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMsg);
                }
            }
        }

        public static void SaveCriticalUpgradeHistory()
        {
            lock (criticalUpgradeHistoryLocker)
            {
                string path = Path.Combine(lorviNorAPI.DicExternalParameters[eSystemActionParameter.UpgradePath].ToString(), "CriticalUpgradeHistory.json");
                string historyContent = JsonConvert.SerializeObject(LstCriticalUpgradesHistory);
                File.WriteAllText(path, historyContent);
            }
        }

        private static void restartCombox()
        {
            KillProcess("DalraZo.ServiceActivator");
            // Requests an immediate Windows restart with zero delay, after the service activator
            // process is stopped.
            Process.Start("shutdown", "/r /t 0");
        }

        private static void KillProcess(string prmProcessName)
        {
            // Kills every running process with that exact name; if none is running, nothing
            // happens.
            foreach (Process process in Process.GetProcesses().Where(ee => ee.ProcessName == prmProcessName).ToList())
            {
                process.Kill();
            }
        }
    }
}
