/*
 * Applies an upgrade from a downloaded package. It writes a start status and extracts the archive
 * at the source path into a fresh Extract_ folder under the upgrade path. From the first extracted
 * subfolder it then copies a browser folder and a service configuration file onto fixed locations
 * on drive C, and runs a group policy restore script with a 20-second limit. Extraction is skipped
 * when any archive entry would exceed the path length budget, and those entries become error
 * messages. With no errors the extract folder is removed and a success status is written;
 * otherwise a failure status is written.
 */
using Microsoft.Web.Administration;
using LorviNor.Classes;
using LorviNor.Enums;
using LorviNor.Interfaces;
using LorviNor.SystemActions;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.ServiceProcess;
using System.Diagnostics;

namespace LorviNor.CriticalUpgrades
{
    class clsCriticalUpgrade_Ver_1_50_8_101_99 : ICriticalUpgrade
    {
        public const string C_ServiceActivatorAppName = "DalraZo.ServiceActivator";
        public const string C_BrowserProcessName = "chrome";
        public const string C_UpgradeHistoryFilename = "VersionHistory.json";
        string ICriticalUpgrade.UpgradeVersion => "1_50_8_101_99";

        /// <summary>
        /// Returns a result whose IsSucceed is true only when no archive entry was over length.
        /// Status is written as StartUpgrade first, then either UpgradeSucceed or UpgradeFailed.
        /// Any exception deletes the upgrade progress folder and is rethrown, so no status after
        /// StartUpgrade is written on that path.
        /// </summary>
        clsSystemActionResult ICriticalUpgrade.Execute(clsLorviNorAPI prmLorviNorAPI, clsAvailableUpdate prmSelectedUpdate)
        {
            clsSystemActionResult systemActionResultObj = new clsSystemActionResult();
            var errorMessages = new List<string>();
            var logs = new List<string>();
            try
            {

                prmLorviNorAPI.WriteUpgradeStatus(eUpgradeStatus.StartUpgrade);

                logs.Add("StartCriticalUpgrade," + prmSelectedUpdate.FullVersionNumber);

                clsLogMessage logMessageObj = new clsLogMessage("AP_LorviNor_Start_Critical_Update");
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);

                // This is the path of the package archive opened for extraction below.
                string sourcePath = prmLorviNorAPI.DicExternalParameters[eSystemActionParameter.SourcePath].ToString();


                // Dots in the version become underscores and the device type is appended. For
                // example, version 1.50.8 with device type 3 gives 1_50_8_3, so the folder is
                // Extract_1_50_8_3.
                var versionExtractDirName = $@"{prmSelectedUpdate.FullVersionNumber.Replace(".", "_")}_{prmSelectedUpdate.DeviceTypeID}";
                //  Create \\Upgrade\Extract_{version} directory 

                string targetPath = Path.Combine(prmLorviNorAPI.DicExternalParameters[eSystemActionParameter.UpgradePath].ToString(), $@"Extract_{versionExtractDirName}");

                var targetDirectoryInfoObj = new DirectoryInfo(targetPath);

                // The folder is removed first because ExtractToDirectory without an overwrite flag
                // throws when a file it would write already exists.
                if (targetDirectoryInfoObj.Exists)
                {
                    logs.Add($"DeleteExistingTargetDirectory,{targetPath}");
                    System.IO.Directory.Delete(targetPath, true);
                }

                logs.Add($"CreateExtractDirectory,{targetPath}");
                targetDirectoryInfoObj.Create();

                // Extraxt the ZIP
                using (ZipArchive archive = ZipFile.Open(sourcePath, ZipArchiveMode.Read))
                {
                    // The length check runs before anything is written. If any entry is too long,
                    // nothing is extracted, GetDirectories below finds no subfolders, and all of
                    // the copy and script steps are skipped.
                    var overLengthEntries = getOverLengthEntries(archive, targetPath);
                    foreach (var overLengthEntry in overLengthEntries)
                        errorMessages.Add($"OverLengthEntry,{overLengthEntry}");

                    if (errorMessages.Count == 0)
                    {
                        logs.Add($"ExtractZipFile,{targetPath}");
                        archive.ExtractToDirectory(targetPath);
                    }

                    // The package is expected to hold one top-level folder. Only the first
                    // directory returned is used as the root for the Files\ paths below.
                    var directories = targetDirectoryInfoObj.GetDirectories();
                    if (directories.Length > 0)
                    {
                        // The variable now points at the package root rather than the extract
                        // folder, which is why it is rebuilt from targetPath after the archive
                        // block.
                        targetDirectoryInfoObj = directories[0];
                        if (directories.Length > 0)
                        {
                            var murntersSourceDirectoryInfo = new DirectoryInfo(Path.Combine(targetDirectoryInfoObj.FullName, @"Files\SystemServices\VelvonoSetup\JalberaBrowser"));
                            var murntersTargetDirectoryInfo = new DirectoryInfo(@"C:\SystemServices\VelvonoSetup\JalberaBrowser");

                            // The browser copy is a merge. Files in the target that are absent
                            // from the package are kept, and files with the same name are
                            // overwritten.
                            if (murntersSourceDirectoryInfo.Exists)
                            {
                                if (!murntersTargetDirectoryInfo.Exists)
                                {
                                    logs.Add($"CreateJalberaBrowserTargetFolder,{murntersTargetDirectoryInfo.FullName}");
                                    murntersTargetDirectoryInfo.Create();
                                }

                                // Each target path is built by replacing the source root with the
                                // target root. For example, ...\JalberaBrowser\bin under the
                                // extract folder becomes
                                // C:\SystemServices\VelvonoSetup\JalberaBrowser\bin. Folders are
                                // created first, so every file copy has an existing parent.
                                logs.Add($"CopyJalberaBrowser,Source:{murntersSourceDirectoryInfo.FullName},Target:{murntersTargetDirectoryInfo.FullName}");
                                //Now Create all of the directories
                                foreach (string dirPath in Directory.GetDirectories(murntersSourceDirectoryInfo.FullName, "*", SearchOption.AllDirectories))
                                    System.IO.Directory.CreateDirectory(dirPath.Replace(murntersSourceDirectoryInfo.FullName, murntersTargetDirectoryInfo.FullName));

                                //Copy all the files & Replaces any files with the same name
                                foreach (string newPath in Directory.GetFiles(murntersSourceDirectoryInfo.FullName, "*.*", SearchOption.AllDirectories))
                                    System.IO.File.Copy(newPath, newPath.Replace(murntersSourceDirectoryInfo.FullName, murntersTargetDirectoryInfo.FullName), true);
                            }

                            var serviceActivatorTempConfigFile = new FileInfo(Path.Combine(targetDirectoryInfoObj.FullName, @"Files\DalraZo.ServiceActivator\DalraZo.ServiceActivator.exe.config"));
                            var serviceActivatorConfigFile = new FileInfo(@"C:\DalraZo.ServiceActivator\DalraZo.ServiceActivator.exe.config");

                            // The installed configuration is overwritten only when the package
                            // carries a replacement.
                            if (serviceActivatorTempConfigFile.Exists)
                            {
                                logs.Add($"CopyServiceActivatorConfig,Source:{serviceActivatorTempConfigFile.FullName},Target:{serviceActivatorConfigFile.FullName}");

                                serviceActivatorTempConfigFile.CopyTo(serviceActivatorConfigFile.FullName, true);
                            }

                            // Any failure to find or run the restore script is swallowed, so it
                            // never changes the upgrade result.
                            try
                            {
                                // Restore local group policy
                                FileInfo restoreCmdFileInfo = new FileInfo(Path.Combine(targetDirectoryInfoObj.FullName, @"Files\SystemServices\VelvonoSetup\ADMIN\LGPO\restore.cmd"));
                                using (Process executeRestoreCmdProcess = new Process
                                {
                                    StartInfo = new ProcessStartInfo(restoreCmdFileInfo.FullName)
                                })
                                {
                                    executeRestoreCmdProcess.Exited += executeRestoreCmd_Exited;

                                    executeRestoreCmdProcess.Start();
                                    // The wait is at most 20000 ms, that is 20 seconds; a script
                                    // still running after that is killed.
                                    if (!executeRestoreCmdProcess.WaitForExit(20000))
                                        executeRestoreCmdProcess.Kill();
                                }
                            }
                            catch (Exception)
                            {

                            }

                        }
                    }

                }
                if (errorMessages.Count == 0)
                {
                    // This is rebuilt from targetPath so that the whole Extract_ folder is
                    // deleted, not just the package subfolder.
                    targetDirectoryInfoObj = new DirectoryInfo(targetPath);

                    if (targetDirectoryInfoObj.Exists)
                    {
                        logs.Add($"RemoveTargetDirectory,{targetPath}");
                        System.IO.Directory.Delete(targetPath, true);
                    }

                    prmLorviNorAPI.WriteUpgradeStatus(eUpgradeStatus.UpgradeSucceed);
                    systemActionResultObj.IsSucceed = true;

                }
                else
                {
                    prmLorviNorAPI.WriteUpgradeStatus(eUpgradeStatus.UpgradeFailed);
                }
            }
            catch (Exception ex)
            {
                // The progress folder is read from the global object's parameters, not from
                // prmLorviNorAPI. The Extract_ folder is left in place on this path.
                var upgradeProgressFolder = clsGlobals.CurrentLorviNorObj.DicExternalParameters[eSystemActionParameter.UpgradeProgressPath].ToString();
                if (new DirectoryInfo(upgradeProgressFolder).Exists)
                {
                    logs.Add($"DeleteExistingUpgradeProgressDirectory,{upgradeProgressFolder}");
                    Directory.Delete(upgradeProgressFolder, true);
                }

                throw ex;
            }

            return systemActionResultObj;
        }

        /// <summary>
        /// Returns the full names of entries whose length exceeds 248 minus the target path length.
        /// For example, a 60-character target leaves 188, so a 190-character entry is reported. The
        /// list is empty when every entry fits.
        /// </summary>
        List<string> getOverLengthEntries(ZipArchive prmArchive, string prmTargetPath)
        {
            List<string> result = new List<string>();
            int lengthLimit = 248;
            // Verify path names are less than 248 characters.
            foreach (var entry in prmArchive.Entries)
            {
                if (entry.FullName.Length > (lengthLimit - prmTargetPath.Length))
                {
                    result.Add(entry.FullName);
                }
            }

            return result;
        }

        private void executeRestoreCmd_Exited(object sender, EventArgs e)
        {
        }

    }
}
