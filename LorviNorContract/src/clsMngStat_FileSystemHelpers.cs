/*
 * Applies upgrade packages stored as zip archives to folders on disk, and keeps an earlier copy of
 * each folder beside it so the two can be swapped. ExtractFilesFromUpdArchive clears the static
 * HsChangedFilesAndFolders set, lists the entries whose MD5 differs from the file already at the
 * target, and writes them with verified retries, recording each touched folder and file in the
 * set. SwitchCurrentAndOldFolders then acts only on folders in that set. It tops up mandatory
 * files in the old-version folder and swaps that folder with the current one through a _Temp
 * rename, which UndoUncompletedCurrentAndOldFoldersSwitch can reverse after an interruption.
 * Progress and failures are reported as text through the shared Events object, and folder renames
 * retry according to the two static retry settings.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security.Cryptography;
using System.Threading;

namespace LorviNor.Contract
{
    public static class clsMngStat_FileSystemHelpers
    {
        /// <summary>
        /// The single instance through which every method here reports progress. Subscribers attach
        /// to it to receive status text and rename notices.
        /// </summary>
        public static clsMngStat_FileSystemEvents Events = new clsMngStat_FileSystemEvents();
        /// <summary>
        /// Shared state that links extraction to the switch. It holds the lowercase folder IDs
        /// (from GetFolderID) and the lowercase original file paths touched by the last extraction.
        /// ExtractFilesFromUpdArchive clears it and SwitchCurrentAndOldFolders reads it, so
        /// extraction must run first.
        /// </summary>
        public static HashSet<string> HsChangedFilesAndFolders = new HashSet<string>();

        /// <summary>
        /// The number of failed rounds RenameDirectory allows before it rethrows. At its default of
        /// 0, or at 1, the first failed round already rethrows.
        /// </summary>
        public static int AcionMaxRetryTimes { get; set; }
        /// <summary>
        /// The pause between RenameDirectory rounds, in seconds; it is multiplied by 1000 for
        /// Thread.Sleep.
        /// </summary>
        public static int AcionRetryWaitTimeInSeconds { get; set; }
        

        /// <summary>
        /// Returns the package's VersionInfo.json contents only when they pass the checks below;
        /// otherwise it returns null, including for a missing file or a package without that entry.
        /// The entry is matched by file name alone, so the first VersionInfo.json in any folder of
        /// the zip is used. A file that is not a zip makes ZipFile.Open throw instead.
        /// FirmwareVersions is pruned in place, so the caller sees only firmware that is both
        /// declared and present in the archive.
        /// </summary>
        public static clsCurrentSystemVersion GetValidLorviNorFileVersionInfo(string prmFile)
        {
            clsCurrentSystemVersion lvClslorviNorVersion = null;
            if (File.Exists(prmFile))
            {
                //open the file using a stream reader
                clsCurrentSystemVersion lvVersionInfo = null;
                using (ZipArchive lvArchive = ZipFile.Open(prmFile, ZipArchiveMode.Read))
                {
                    ZipArchiveEntry lvVersionInfoEntry = lvArchive.Entries.FirstOrDefault(e => e.Name == "VersionInfo.json");
                    if (lvVersionInfoEntry != null)
                    {
                        using (StreamReader lvVersionInfoReader = new StreamReader(lvVersionInfoEntry.Open()))
                        {
                            lvVersionInfo = (clsCurrentSystemVersion)new JsonSerializer().Deserialize(lvVersionInfoReader, typeof(clsCurrentSystemVersion));
                        }
                        if (lvVersionInfo != null)
                        {
                            if (lvVersionInfo.FirmwareVersions != null && lvVersionInfo.FirmwareVersions.Count > 0)
                            {
                                // Holds the firmware still waiting to be confirmed by a file in
                                // the archive; each one is struck off when a matching file is
                                // found.
                                HashSet<string> lvHsFirmwares = new HashSet<string>();
                                // Keys to drop are gathered here and removed after the loop,
                                // because removing from the dictionary while enumerating its Keys
                                // would throw.
                                HashSet<string> lvHsFirmwareKeysToRemove = new HashSet<string>();
                                Version lvVersion;
                                foreach (var firmware in lvVersionInfo.FirmwareVersions.Keys)
                                {
                                    // A key is kept only if it is a defined name of
                                    // eFirmwareUpgradeTypes (Enum.IsDefined on a string is
                                    // case-sensitive) and its value parses as System.Version. That
                                    // needs at least major.minor: "1.4" passes, while "1" and
                                    // "v1.4" fail.
                                    if (Enum.IsDefined(typeof(Enums.eFirmwareUpgradeTypes), firmware) &&
                                        Version.TryParse(lvVersionInfo.FirmwareVersions[firmware], out lvVersion))
                                    {
                                        lvHsFirmwares.Add(firmware);
                                    }
                                    else
                                    {
                                        lvHsFirmwareKeysToRemove.Add(firmware);
                                    }
                                }
                                foreach (var firmwareToRemove in lvHsFirmwareKeysToRemove)
                                {
                                    if (lvVersionInfo.FirmwareVersions.ContainsKey(firmwareToRemove))
                                    {
                                        lvVersionInfo.FirmwareVersions.Remove(firmwareToRemove);
                                    }
                                }
                                if (lvVersionInfo.FirmwareVersions.Count > 0)
                                {
                                    // Zip entry names use forward slashes, so the folder path is
                                    // lowercased and converted to match the lowercased entry
                                    // names, giving "systemservices/firmware".
                                    string lvFirmwaresPath = "SystemServices\\Firmware";
                                    lvFirmwaresPath = lvFirmwaresPath.ToLower().Replace("\\", "/");
                                    bool lvIsFirmwareFolderFound = false;
                                    string lvFirmware = null;
                                    foreach (var entry in lvArchive.Entries)
                                    {
                                        // Contains rather than StartsWith, so the firmware folder
                                        // may sit under any top-level folder in the package.
                                        if (entry.FullName.ToLower().Contains(lvFirmwaresPath))
                                        {
                                            lvIsFirmwareFolderFound = true;
                                            // Folder entries end with "/" and never count as a
                                            // firmware file.
                                            if (!entry.FullName.EndsWith("/"))
                                            {
                                                lvFirmware = null;
                                                foreach (var lvHsFirmware in lvHsFirmwares)
                                                {
                                                    // A firmware counts as present only when a file lies
                                                    // inside its own subfolder, such as
                                                    // ".../systemservices/firmware/<name>/image.bin"; an
                                                    // empty subfolder does not count.
                                                    if (entry.FullName.ToLower().Contains(lvFirmwaresPath + "/" + lvHsFirmware.ToLower() + "/"))
                                                    {
                                                        lvFirmware = lvHsFirmware;
                                                        break;
                                                    }
                                                }
                                                // Once every declared firmware has a file, no more
                                                // entries need scanning.
                                                if (lvFirmware != null && lvHsFirmwares.Contains(lvFirmware))
                                                {
                                                    lvHsFirmwares.Remove(lvFirmware);
                                                    if (lvHsFirmwares.Count == 0)
                                                    {
                                                        break;
                                                    }
                                                } 
                                            }
                                        }
                                        else if (lvIsFirmwareFolderFound)
                                        {
                                            // After the firmware folder has been seen, the first
                                            // entry outside it ends the scan. This relies on the
                                            // archive listing that folder's entries together;
                                            // firmware whose files appear later stays unconfirmed.
                                            break;
                                        }
                                    }
                                    // Firmware that is declared in the JSON but has no file in the
                                    // archive is dropped from the result.
                                    foreach (var firmware in lvHsFirmwares)
                                    {
                                        if (lvVersionInfo.FirmwareVersions.ContainsKey(firmware))
                                        {
                                            lvVersionInfo.FirmwareVersions.Remove(firmware);
                                        }
                                    }
                                }
                            }
                            // An empty dictionary becomes null, so callers see null both when no
                            // firmware was declared and when none survived pruning.
                            if (lvVersionInfo.FirmwareVersions != null && lvVersionInfo.FirmwareVersions.Count == 0)
                            {
                                lvVersionInfo.FirmwareVersions = null;
                            }

                            Version lvVersion1, lvVersion2, lvVersion3;
                            // The result is accepted only if BuildNumber is positive and Version,
                            // MinUpgradeVersion and LorviNorWebAppVersion all parse as
                            // System.Version. Failing any one of these returns null.
                            if (lvVersionInfo.BuildNumber > 0 &&
                                Version.TryParse(lvVersionInfo.Version, out lvVersion1) &&
                                Version.TryParse(lvVersionInfo.MinUpgradeVersion, out lvVersion2) &&
                                Version.TryParse(lvVersionInfo.LorviNorWebAppVersion, out lvVersion3))
                            {
                                lvClslorviNorVersion = lvVersionInfo;
                            }
                        }
                    }
                }
            }
            return lvClslorviNorVersion;
        }

        /// <summary>
        /// Cuts the path at its last backslash after ignoring trailing ones, so "C:\Apps\Web\"
        /// gives "C:\Apps". Null, blank, a root such as "C:\" and any path without a backslash give
        /// an empty string. Forward slashes are not treated as separators.
        /// </summary>
        public static string GetParentFolder(string prmFolderPath)
        {
            string lvRes = string.Empty;
            if (!string.IsNullOrWhiteSpace(prmFolderPath))
            {
                var lvIndx = prmFolderPath.TrimEnd('\\').LastIndexOf('\\');
                if (lvIndx > -1)
                {
                    lvRes = prmFolderPath.Substring(0, lvIndx);
                } 
            }
            return lvRes;
        }

        /// <summary>
        /// Works like GetOldVersionFolderPath but hands back an empty folder: an existing non-empty
        /// old-version folder is deleted with all its contents and recreated. With
        /// prmCreateIfNotExists false and no folder present, the path is returned without creating
        /// anything.
        /// </summary>
        public static string GetOldVersionFolderPathOverride(string prmFolderPath, bool prmRenameIfExists = true, bool prmCreateIfNotExists = true)
        {
            string lvRes = null;
            lvRes = GetOldVersionFolderPath(prmFolderPath, prmRenameIfExists, prmCreateIfNotExists);
            if (Directory.Exists(lvRes) && Directory.EnumerateFileSystemEntries(lvRes).Any())
            {
                Directory.Delete(lvRes, true);
                Directory.CreateDirectory(lvRes);
            }
            return lvRes;
        }

        /// <summary>
        /// Looks for a sibling folder named "&lt;folder&gt;_Old*". By default it renames the folder
        /// it finds to a fresh timestamped name from CreateOldVersionFolderName; when none exists,
        /// that fresh name is used instead. With prmRenameIfExists false, the found path is
        /// returned unchanged; the switch and backup methods use this to locate the folder without
        /// side effects.
        /// </summary>
        public static string GetOldVersionFolderPath(string prmFolderPath, bool prmRenameIfExists = true, bool prmCreateIfNotExists = true)
        {
            string lvRes = null;
            // With a trailing backslash, Path.GetFileName would return an empty name and the
            // search pattern would lose the folder name.
            if (prmFolderPath.EndsWith("\\"))
            {
                prmFolderPath = prmFolderPath.TrimEnd('\\');
            }
            var lvParentFolder = GetParentFolder(prmFolderPath);
            if (Directory.Exists(lvParentFolder))
            {
                // The pattern also matches a "_Temp" folder left by an interrupted switch, and any
                // other name that starts with "<folder>_Old".
                var lvPattern = Path.GetFileName(prmFolderPath) + "_Old" + "*";
                // When several folders match, the first in descending string order of the full
                // path is taken. This is text order, not a comparison of the timestamps.
                lvRes = Directory.EnumerateDirectories(lvParentFolder, lvPattern)
                    .OrderByDescending(folderName => folderName).FirstOrDefault();
            }
            var lvNewOldVersionFolderName = CreateOldVersionFolderName(prmFolderPath);
            if (lvRes != null)
            {
                if (prmRenameIfExists)
                {
                    RenameDirectory(lvRes, lvNewOldVersionFolderName);
                    lvRes = lvNewOldVersionFolderName;
                }
            }
            else //create new Old Version Folder
            {
                lvRes = lvNewOldVersionFolderName;
            }
            // Only the final path is created. With prmCreateIfNotExists false, the returned path
            // may not exist.
            if (prmCreateIfNotExists && !Directory.Exists(lvRes))
            {
                Directory.CreateDirectory(lvRes);//make sure old version folder exists
            }
            return lvRes;
        }

        /// <summary>
        /// Moves a folder to a new path with retries, and raises OnFolderRenamed afterwards when
        /// prmIsFireEvent is set. An exception that outlasts the retries reaches the caller, and no
        /// event is raised then.
        /// </summary>
        public static void RenameDirectory(string prmFolderPath, string prmNewFolderPath, string prmFolderID = "", bool prmIsFireEvent = false)
        {
            var lvDir = new DirectoryInfo(prmFolderPath);
            int lvRetries = 0;
            while (true)
            {
                try
                {
                    try
                    {
                        lvDir.MoveTo(prmNewFolderPath);
                    }
                    catch
                    {
                        // Attributes are reset only while fewer than two rounds have failed; later
                        // rounds just try the move again.
                        if (lvRetries < 2)
                        {
                            SetDirectoryAttributesToNormal(lvDir);
                        }
                        // This second attempt runs whether or not attributes were reset, so each
                        // round makes up to two MoveTo calls.
                        lvDir.MoveTo(prmNewFolderPath);//retry ater setting attributes
                    }
                }
                catch
                {
                    lvRetries++;
                    // lvRetries counts failed rounds. With AcionMaxRetryTimes at 3, rounds 1 and 2
                    // reset attributes, round 3 does not, and the third failure rethrows the last
                    // exception.
                    if (lvRetries < AcionMaxRetryTimes)
                    {
                        Thread.Sleep(AcionRetryWaitTimeInSeconds * 1000);
                    }
                    else
                    {
                        throw;
                    }
                    continue;
                }
                break;
            }
            
            // The event fires only after the move succeeded, and carries the caller's folder ID
            // with the old and new paths.
            if (prmIsFireEvent)
            {
                Events.FireOnFolderRenamed(prmFolderID, prmFolderPath, prmNewFolderPath);
            } 
        }

        /// <summary>
        /// Works depth-first: each subfolder's contents are reset before the subfolder itself, then
        /// this folder's files, then prmDirectory. Normal clears flags such as ReadOnly and Hidden
        /// that can make MoveTo fail.
        /// </summary>
        public static void SetDirectoryAttributesToNormal(DirectoryInfo prmDirectory)
        {
            foreach(DirectoryInfo childDir in prmDirectory.GetDirectories())
            {
                SetDirectoryAttributesToNormal(childDir);
                childDir.Attributes = FileAttributes.Normal;
            }
            foreach (FileInfo childFile in prmDirectory.GetFiles())
            {
                childFile.Attributes = FileAttributes.Normal;
            }
            prmDirectory.Attributes = FileAttributes.Normal;
        }


        /// <summary>
        /// Swaps a folder with its old-version sibling after an extraction. It does nothing unless
        /// the folder's ID is in HsChangedFilesAndFolders and an old-version folder exists. First,
        /// each mandatory file is copied from the current folder into the old-version folder when
        /// it is missing there, or when it differs there and CopyCondition is ChecksumDiff. Three
        /// renames then make the old-version folder current and keep the former contents as a new
        /// timestamped old-version folder.
        /// </summary>
        public static void SwitchCurrentAndOldFolders(string prmFolderID, string prmFolderPath, List<clsFileCopyAction> prmLstMandatoryFiles = null)
        {
            //Create folder to make it easier to copy and validate (if not exists)
            if (!Directory.Exists(prmFolderPath))
            {
                Directory.CreateDirectory(prmFolderPath);
            }
            // The ID is the lowercased path without trailing slashes, the same form extraction
            // stores through GetFolderID.
            var lvFolderID = GetFolderID(prmFolderPath);
            if (HsChangedFilesAndFolders.Contains(lvFolderID))
            {
                // Finds the folder without renaming or creating it. If none is found, a fresh name
                // that does not exist is returned, and the Exists check below skips the rest.
                var lvOldVersionFolder = GetOldVersionFolderPath(prmFolderPath, false, false);
                if (Directory.Exists(prmFolderPath) && Directory.Exists(lvOldVersionFolder))
                {
                    if (prmLstMandatoryFiles != null && prmLstMandatoryFiles.Count > 0)
                    {
                        string lvFileName = null;
                        string lvFilePathInOldVersionFolder = null;
                        string lvSrcChecksum = null;
                        string lvTargerChecksum = null;
                        bool lvIsAction = false;
                        using (var lvMd5 = MD5.Create())
                        {
                            foreach (var lvFile in prmLstMandatoryFiles)
                            {
                                lvFilePathInOldVersionFolder = Path.Combine(lvOldVersionFolder, lvFile.FileName);
                                // A file whose path under the current folder was recorded by the
                                // extraction is not copied here. The key is the lowercased
                                // combined path, matched against the lowercased OriginalFilePath
                                // values.
                                if (!HsChangedFilesAndFolders.Contains(Path.Combine(prmFolderPath, lvFile.FileName).ToLower()))
                                {
                                    lvIsAction = false;
                                    lvFileName = Path.Combine(prmFolderPath, lvFile.FileName);
                                    if (File.Exists(lvFileName))
                                    {
                                        // When the target is missing, the file is copied
                                        // unconditionally and its folder is created first.
                                        // lvSrcChecksum is cleared so the copy loop below runs
                                        // once without verification.
                                        if (!File.Exists(lvFilePathInOldVersionFolder))
                                        {
                                            lvIsAction = true;
                                            lvSrcChecksum = null;
                                            var lvTargetFileFolder = Path.GetDirectoryName(lvFilePathInOldVersionFolder);
                                            if (!Directory.Exists(lvTargetFileFolder))
                                            {
                                                Directory.CreateDirectory(lvTargetFileFolder);
                                            }
                                        }
                                        else if (lvFile.CopyCondition == Enums.eFileCopyConditions.ChecksumDiff)
                                        {
                                            // Under ChecksumDiff, an existing target is replaced
                                            // only when the MD5 strings differ. With any other
                                            // condition, an existing target is kept.
                                            using (var lvSrcFile = File.OpenRead(lvFileName))
                                            {
                                                lvSrcChecksum = GetFileCheckSum(lvSrcFile, lvMd5);
                                            }
                                            using (var lvTargetFile = File.OpenRead(lvFilePathInOldVersionFolder))
                                            {
                                                lvTargerChecksum = GetFileCheckSum(lvTargetFile, lvMd5);
                                            }
                                            if (lvSrcChecksum != lvTargerChecksum)
                                            {
                                                lvIsAction = true;
                                            }
                                        }
                                        if (lvIsAction)
                                        {
                                            // Makes up to three copies. A retry happens only when
                                            // a source checksum is known and the copy's checksum
                                            // does not match it. For a missing target,
                                            // lvSrcChecksum is null, so there is one copy and no
                                            // retry.
                                            int lvMaxTries = 3;
                                            int lvTries = 0;
                                            do
                                            {
                                                Events.FireOnFileSystemEvent("Trying to copy file " + lvFileName + " to " + lvFilePathInOldVersionFolder);
                                                File.Copy(lvFileName, lvFilePathInOldVersionFolder, true);
                                                using (var lvTargetFile2 = File.OpenRead(lvFilePathInOldVersionFolder))
                                                {
                                                    lvTargerChecksum = GetFileCheckSum(lvTargetFile2, lvMd5);
                                                }
                                                lvTries++;
                                            } while (lvTries < lvMaxTries && !string.IsNullOrWhiteSpace(lvSrcChecksum) && lvTargerChecksum != lvSrcChecksum);
                                            // After three mismatching copies the method throws.
                                            // Files already copied stay in place and no folder is
                                            // renamed.
                                            if (lvTries >= lvMaxTries && !string.IsNullOrWhiteSpace(lvSrcChecksum) && lvTargerChecksum != lvSrcChecksum)
                                            {
                                                var lvMsg = $"Fail to copy file {lvFileName} to {lvFilePathInOldVersionFolder} after trying {lvTries} times.";
                                                Events.FireOnFileSystemEvent(lvMsg);
                                                throw new Exception(lvMsg);
                                            }
                                            else
                                            {
                                                Events.FireOnFileSystemEvent("The file " + lvFileName + " was copied successfully to " + lvFilePathInOldVersionFolder);
                                            }
                                        }
                                    } 
                                }
                            }
                        }
                    }

                    // The new name for the current folder matches the "<folder>_Old*" pattern, so
                    // the existing old-version folder is first moved to a "_Temp" name that
                    // lookups can tell apart.
                    var lvNewOldVersionFolder = CreateOldVersionFolderName(prmFolderPath);
                    // A folder whose name already ends in _Temp, for instance one returned by the
                    // lookup after an interrupted switch, is used as it is.
                    if(!lvOldVersionFolder.ToLower().EndsWith("_Temp".ToLower()))
                    { 
                        // The order allows recovery. After this rename only the _Temp name marks
                        // the switch; after the next one the current path is missing.
                        // UndoUncompletedCurrentAndOldFoldersSwitch reverses either state. Each
                        // rename raises OnFolderRenamed with prmFolderID.
                        RenameDirectory(lvOldVersionFolder, lvOldVersionFolder + "_Temp", prmFolderID, true);
                        lvOldVersionFolder = lvOldVersionFolder + "_Temp";
                    }
                    RenameDirectory(prmFolderPath, lvNewOldVersionFolder, prmFolderID, true);
                    // Last step: the former old-version contents take over the original path.
                    RenameDirectory(lvOldVersionFolder, prmFolderPath, prmFolderID, true);
                }
            } 
        }


        /// <summary>
        /// Copies mandatory files from a folder into its existing old-version folder, without
        /// checking HsChangedFilesAndFolders and without renaming anything. A missing target is
        /// always copied. Under ChecksumDiff, an existing target is copied again and checked
        /// against the source MD5; other conditions leave existing targets alone. Nothing happens
        /// when no old-version folder exists or the list is null or empty.
        /// </summary>
        public static void BackUpCurrentToOldFolders(string prmFolderID, string prmFolderPath, List<clsFileCopyAction> prmLstMandatoryFiles = null)
        {
            //Create folder to make it easier to copy and validate (if not exists)
            if (!Directory.Exists(prmFolderPath))
            {
                Directory.CreateDirectory(prmFolderPath);
            }
            var lvFolderID = GetFolderID(prmFolderPath);
                // Nothing is renamed or created here, so a backup only goes into an old-version
                // folder that already exists.
                var lvOldVersionFolder = GetOldVersionFolderPath(prmFolderPath, false, false);
                if (Directory.Exists(prmFolderPath) && Directory.Exists(lvOldVersionFolder))
                { 
                    if (prmLstMandatoryFiles != null && prmLstMandatoryFiles.Count > 0)
                    {
                        string lvTargetFileFullname = null;
                        string lvFileFullname = null;
                        string lvSrcChecksum = null; 
                        string lvTargerChecksum = null;
                        bool lvIsAction = false;
                        using (var lvMd5 = MD5.Create())
                        {
                            foreach (var lvFile in prmLstMandatoryFiles)
                            {
                                lvTargetFileFullname = Path.Combine(lvOldVersionFolder, lvFile.FileName);
                                lvIsAction = false;
                                lvFileFullname = Path.Combine(prmFolderPath, lvFile.FileName);
                                if (File.Exists(lvFileFullname))
                                {
                                    if (!File.Exists(lvTargetFileFullname))
                                    {
                                        lvIsAction = true;
                                        lvSrcChecksum = null;
                                        var lvTargetFileFolder = Path.GetDirectoryName(lvTargetFileFullname);
                                        if (!Directory.Exists(lvTargetFileFolder))
                                        {
                                            Directory.CreateDirectory(lvTargetFileFolder);
                                        }
                                    } 
                                    else if(lvFile.CopyCondition == Enums.eFileCopyConditions.ChecksumDiff) 
                                    {
                                        // The source hash taken here is what the copy loop below
                                        // checks each copy against.
                                        Events.FireOnFileSystemEvent("Required to copy file " + lvFileFullname + " to " + lvTargetFileFullname);
                                        lvIsAction = true;
                                        using (var lvSrcFile = File.OpenRead(lvFileFullname))
                                        {
                                            lvSrcChecksum = GetFileCheckSum(lvSrcFile, lvMd5);
                                        }
                                        using (var lvTargetFile = File.OpenRead(lvTargetFileFullname))
                                        {
                                            lvTargerChecksum = GetFileCheckSum(lvTargetFile, lvMd5);
                                        }
                                        if (lvSrcChecksum != lvTargerChecksum)
                                        {
                                            lvIsAction = true;
                                        }
                                    }
                                    if (lvIsAction)
                                    {
                                        // Makes up to three verified copies when a source hash is
                                        // known, and one unverified copy when the target was
                                        // missing. A third mismatch throws and leaves the
                                        // remaining files uncopied.
                                        int lvMaxTries = 3;
                                        int lvTries = 0;
                                        do
                                        {
                                            Events.FireOnFileSystemEvent("Trying to copy file " + lvFileFullname + " to " + lvTargetFileFullname);
                                            File.Copy(lvFileFullname, lvTargetFileFullname, true);
                                            using (var lvTargetFile2 = File.OpenRead(lvTargetFileFullname))
                                            {
                                                lvTargerChecksum = GetFileCheckSum(lvTargetFile2, lvMd5);
                                            }
                                            lvTries++;
                                        } while (lvTries < lvMaxTries && !string.IsNullOrWhiteSpace(lvSrcChecksum) && lvTargerChecksum != lvSrcChecksum);
                                        if (lvTries >= lvMaxTries && !string.IsNullOrWhiteSpace(lvSrcChecksum) && lvTargerChecksum != lvSrcChecksum)
                                        {
                                            var lvMsg = $"Fail to copy file {lvFileFullname} to {lvTargetFileFullname} after trying {lvTries} times.";
                                            Events.FireOnFileSystemEvent(lvMsg);
                                            throw new Exception(lvMsg);
                                        }
                                        else
                                        {
                                            Events.FireOnFileSystemEvent("The file " + lvFileFullname + " was copied successfully to " + lvTargetFileFullname);
                                        }
                                    }
                                }
                            }
                        }
                    }

                }
        }

        /// <summary>
        /// Repairs a switch that stopped part-way; these renames raise no event. If the folder
        /// itself is missing, the first non-_Temp "&lt;folder&gt;_Old*" sibling that the
        /// enumeration returns is renamed back to it; then any "_Temp" sibling loses its suffix.
        /// Traced against SwitchCurrentAndOldFolders: stopped after the first rename, only the
        /// _Temp rename is undone. Stopped after the second, and with that folder the only
        /// non-_Temp match, the current folder comes back and the _Temp folder returns to its old
        /// name. After a complete switch, neither branch applies.
        /// </summary>
        public static void UndoUncompletedCurrentAndOldFoldersSwitch(string prmFolderPath)
        {
            if (prmFolderPath.EndsWith("\\"))
            {
                prmFolderPath = prmFolderPath.TrimEnd('\\');
            }
            var lvParentFolder = GetParentFolder(prmFolderPath);
            if (Directory.Exists(lvParentFolder))
            {
                var lvPattern = Path.GetFileName(prmFolderPath) + "_Old" + "*";
                var lvOldVersionPath = Directory.EnumerateDirectories(lvParentFolder, lvPattern)
                    .Where(folderName => !folderName.ToLower().EndsWith("_Temp".ToLower())).FirstOrDefault();
                var lvOldVersionPath2 = Directory.EnumerateDirectories(lvParentFolder, lvPattern)
                    .Where(folderName => folderName.ToLower().EndsWith("_Temp".ToLower())).FirstOrDefault();
                if (!Directory.Exists(prmFolderPath))
                {
                    if (lvOldVersionPath != null)
                    {
                        RenameDirectory(lvOldVersionPath, prmFolderPath);
                    }
                }
                if (lvOldVersionPath2 != null)
                {
                    // The suffix is cut at its last case-insensitive occurrence, so
                    // "Web_Old_X_Temp" becomes "Web_Old_X".
                    var indx = lvOldVersionPath2.ToLower().LastIndexOf("_Temp".ToLower());
                    if (indx < 0) { indx = 0; }
                    RenameDirectory(lvOldVersionPath2, lvOldVersionPath2.Substring(0, indx));
                }

            }
        }

        /// <summary>
        /// Builds "&lt;folder&gt;_Old_" followed by the local time as yyyy_MMM_dd_HH_mm_ss_ffff,
        /// down to ten-thousandths of a second; for example, "...\Web\" becomes "...\Web_Old_" plus
        /// that timestamp. MMM is a month abbreviation in the current culture. Two calls within the
        /// same ten-thousandth of a second return the same name.
        /// </summary>
        public static string CreateOldVersionFolderName(string prmFolderPath)
        {
            if (prmFolderPath.EndsWith("\\"))
            {
                prmFolderPath = prmFolderPath.TrimEnd('\\');
            }
            var lvTimestamp = DateTime.Now.ToString("yyyy_MMM_dd_HH_mm_ss_ffff");
            return prmFolderPath + "_Old" + "_" + lvTimestamp;
        }

        
        
        /// <summary>
        /// Lists, for each source location key (lowercased), the archive files whose target is
        /// missing or has a different MD5; unchanged files are left out. Each file entry goes to
        /// the first location whose PartialTargetPath appears anywhere in its path, ignoring case.
        /// As a side effect, the folder ID of every matched location is added to
        /// HsChangedFilesAndFolders. Keys that differ only in case make the initial Add throw.
        /// </summary>
        static Dictionary<string, List<clsArchiveEntryExtreactInfo>> createListOfChangedFilesToExtract(ZipArchive prmUpdArchive, MD5 prmMd5, Dictionary<string, clsTargetPathInfo> prmDicSourceTargetLocations)
        {
            var lvDicEntriesToExtract = new Dictionary<string, List<clsArchiveEntryExtreactInfo>>();
            foreach (var lvSrcEntryLocation in prmDicSourceTargetLocations.Keys)
            {
                // Every key gets a list up front, so callers can index any location even when
                // nothing changed there.
                lvDicEntriesToExtract.Add(lvSrcEntryLocation.ToLower(), new List<clsArchiveEntryExtreactInfo>());
            }
            if (prmUpdArchive != null && prmUpdArchive.Entries.Count > 0)
            {

                int lvClientSystemEntryLocationIndex;
                string lvSrcEntryLocation = null;
                string lvTargetFileFullPath, lvTargetFileToValidatePartialPath, lvTargetFileHash, lvTargetFileChkSum;
                clsTargetPathInfo lvTargetPathInfo = null;
                foreach (var lvEntry in prmUpdArchive.Entries)
                {
                    if (!lvEntry.FullName.EndsWith("/"))
                    {
                        // The last matched location is tried first, so consecutive entries from
                        // one folder skip the full search. It is null only until the first search.
                        if (lvTargetPathInfo == null)
                        {
                            lvClientSystemEntryLocationIndex = -1;
                        }
                        else
                        {
                            lvClientSystemEntryLocationIndex = lvEntry.FullName.ToLower().IndexOf(lvTargetPathInfo.PartialTargetPath.ToLower());
                        }
                        if (lvClientSystemEntryLocationIndex == -1)
                        {
                            // In the full search, keys are tried in dictionary order and the first
                            // one contained in the path wins. A PartialTargetPath that is a
                            // substring of another can therefore take that one's entries.
                            foreach (var lvSrcLocationAttr in prmDicSourceTargetLocations.Keys)
                            {
                                lvSrcEntryLocation = lvSrcLocationAttr;
                                lvTargetPathInfo = prmDicSourceTargetLocations[lvSrcLocationAttr];
                                lvClientSystemEntryLocationIndex = lvEntry.FullName.ToLower().IndexOf(lvTargetPathInfo.PartialTargetPath.ToLower());
                                if (lvClientSystemEntryLocationIndex > -1)
                                {
                                    break;
                                }
                            }
                        }

                        if (lvClientSystemEntryLocationIndex > -1)
                        {
                            // The relative path is whatever follows the first occurrence of the
                            // fragment. Example: for entry "Package/WebApp/bin/a.dll" with
                            // PartialTargetPath "WebApp/", the fragment is found at 8, and adding
                            // its length 7 gives 15. That leaves "bin/a.dll", which becomes
                            // "bin\a.dll".
                            lvClientSystemEntryLocationIndex += lvTargetPathInfo.PartialTargetPath.Length;
                            var lvFileToCompare = lvEntry.FullName.Substring(lvClientSystemEntryLocationIndex);
                            lvFileToCompare = lvFileToCompare.Replace("/", "\\");
                            // Entries whose relative path climbs out through ".." segments are
                            // reported and not listed.
                            if (!IsRelativePathWithinTarget(lvFileToCompare))
                            {
                                Events.FireOnFileSystemEvent("Skipping archive entry " + lvEntry.FullName + " because its path leads outside the target folder.");
                                continue;
                            }
                            HsChangedFilesAndFolders.Add(GetFolderID(lvSrcEntryLocation));//switched even when its old version folder holds the package's files already (left there by a rollback)
                            // This is plain concatenation, so FullTargetPath must end with a
                            // separator when the relative part does not start with one.
                            lvTargetFileFullPath = lvTargetPathInfo.FullTargetPath + lvFileToCompare;
                            using (var lvNewFile = lvEntry.Open())
                            {
                                // Hashes the whole entry content; the entry is opened again later
                                // for extraction.
                                lvTargetFileHash = GetFileCheckSum(lvNewFile, prmMd5);
                            }
                            // A missing target or a differing MD5 string puts the entry on the
                            // list; equal hashes skip it. Running again after a complete
                            // extraction therefore lists nothing.
                            if (!File.Exists(lvTargetFileFullPath))
                            {
                                // OriginalFilePath joins the source key, in its given case, with
                                // the relative path. Extraction lowercases it before adding it to
                                // HsChangedFilesAndFolders.
                                lvDicEntriesToExtract[lvSrcEntryLocation.ToLower()].Add(new clsArchiveEntryExtreactInfo() { ArchiveEntryToExtract = lvEntry, ArchiveEntryFileHash = lvTargetFileHash, TargetFilePath = lvTargetFileFullPath, OriginalFilePath = lvSrcEntryLocation + lvFileToCompare });
                            }
                            else
                            {
                                using (var lvOldFile = File.OpenRead(lvTargetFileFullPath))
                                {
                                    lvTargetFileChkSum = GetFileCheckSum(lvOldFile, prmMd5);
                                }
                                if (lvTargetFileHash != lvTargetFileChkSum)
                                {
                                    lvDicEntriesToExtract[lvSrcEntryLocation.ToLower()].Add(new clsArchiveEntryExtreactInfo() { ArchiveEntryToExtract = lvEntry, ArchiveEntryFileHash = lvTargetFileHash, TargetFilePath = lvTargetFileFullPath, OriginalFilePath = lvSrcEntryLocation + lvFileToCompare });
                                }
                            }
                        }
                    }
                } 
            }
            else
            {
                Events.FireOnFileSystemEvent("UPD file is empty.");
            }
            return lvDicEntriesToExtract;
        }

        /// <summary>
        /// Rejects a path if any segment, split on either slash, contains ".." and consists only of
        /// dots and spaces. So "..", "... " and " .. " are rejected, while "a..b" and "." pass.
        /// </summary>
        private static bool IsRelativePathWithinTarget(string prmRelativePath)
        {
            return !prmRelativePath.Split('\\', '/')
                .Any(segment => segment.Contains("..") && segment.Trim(' ', '.').Length == 0);
        }

        /// <summary>
        /// A public wrapper that opens the archive read-only with a fresh MD5. A missing file
        /// returns a dictionary with no keys at all, unlike the per-key empty lists built when the
        /// archive exists. HsChangedFilesAndFolders is added to here but not cleared.
        /// </summary>
        public static Dictionary<string, List<clsArchiveEntryExtreactInfo>> GetListOfChangedFilesToExtract(string prmUpdArchiveFile, Dictionary<string, clsTargetPathInfo> prmDicSourceTargetLocations)
        {
            var lvDicEntriesToExtract = new Dictionary<string, List<clsArchiveEntryExtreactInfo>>();             
            if (File.Exists(prmUpdArchiveFile))
            {
                //Extract App
                using (var lvMd5 = MD5.Create())
                {
                    using (ZipArchive lvUpdArchive = ZipFile.Open(prmUpdArchiveFile, ZipArchiveMode.Read))
                    { 
                        lvDicEntriesToExtract = createListOfChangedFilesToExtract(lvUpdArchive, lvMd5, prmDicSourceTargetLocations);
                    }
                }
            }
            return lvDicEntriesToExtract;
        }

        /// <summary>
        /// Normalizes a path for set lookups: lowercased, trailing backslashes removed, then
        /// trailing forward slashes. "C:\Apps\Web\" and "c:\apps\web" give the same ID.
        /// </summary>
        public static string GetFolderID(string prmFolderPath)
        {
            return prmFolderPath.ToLower().TrimEnd('\\').TrimEnd('/');
        }


        /// <summary>
        /// Writes every changed entry to its target and checks each written file's MD5 against the
        /// entry's hash. Returns false when the archive is missing, or when a file still mismatches
        /// after three extractions; files written before that stay in place and later ones are not
        /// attempted. Returns true otherwise, even when nothing needed extracting.
        /// </summary>
        public static bool ExtractFilesFromUpdArchive(string prmUpdArchiveFile, Dictionary<string, clsTargetPathInfo> prmDicSourceTargetLocations)
        {
            bool lvExtractResult = false;
            if (File.Exists(prmUpdArchiveFile))
            {
                // Starts a fresh record for this run; SwitchCurrentAndOldFolders later reads what
                // this run adds.
                HsChangedFilesAndFolders.Clear();
                //Extract App
                using (var lvMd5 = MD5.Create())
                {
                    Events.FireOnFileSystemEvent("Loading upd archive...");
                    using (ZipArchive lvUpdArchive = ZipFile.Open(prmUpdArchiveFile, ZipArchiveMode.Read))
                    {
                        int lvRetriesCounter;
                        string lvTargetFileFolder = null;
                        string lvFolderID;
                        int lvExtractedFilesCounter = 0;
                        string lvCalcFileHash;
                        var lvDicEntriesToExtract = createListOfChangedFilesToExtract(lvUpdArchive, lvMd5, prmDicSourceTargetLocations);
                        foreach (var lvSrcEntryLocation in lvDicEntriesToExtract.Keys)
                        {
                            foreach (var entry in lvDicEntriesToExtract[lvSrcEntryLocation])
                            {
                                Events.FireOnFileSystemEvent("Extracting file " + entry.ArchiveEntryToExtract.FullName + " from upd archive to " + entry.TargetFilePath);
                                lvRetriesCounter = 0;
                                lvTargetFileFolder = Path.GetDirectoryName(entry.TargetFilePath);
                                if (!Directory.Exists(lvTargetFileFolder))
                                {
                                    Directory.CreateDirectory(lvTargetFileFolder);
                                }
                                lvFolderID = GetFolderID(lvSrcEntryLocation);
                                if (!HsChangedFilesAndFolders.Contains(lvFolderID))
                                {
                                    HsChangedFilesAndFolders.Add(lvFolderID);
                                }
                                // The file is recorded before it is written, so it stays recorded
                                // even if its extraction then fails.
                                if (!HsChangedFilesAndFolders.Contains(entry.OriginalFilePath.ToLower()))
                                {
                                    HsChangedFilesAndFolders.Add(entry.OriginalFilePath.ToLower());
                                }

                                // ExtractToFile overwrites the target. The file is read back and
                                // hashed after each attempt, with at most three attempts.
                                do
                                {
                                    entry.ArchiveEntryToExtract.ExtractToFile(entry.TargetFilePath, true);
                                    using (var lvOldAppFile = File.OpenRead(entry.TargetFilePath))
                                    {
                                        lvCalcFileHash = GetFileCheckSum(lvOldAppFile, lvMd5);
                                    }
                                    lvRetriesCounter++;
                                } while (lvRetriesCounter < 3 && (lvCalcFileHash != entry.ArchiveEntryFileHash));
                                // After three mismatches the method stops and returns false.
                                if (lvCalcFileHash != entry.ArchiveEntryFileHash && lvRetriesCounter == 3)
                                {
                                    Events.FireOnFileSystemEvent(string.Format("Fail to extract file {0} from upd archive to {1} after trying {2} times.", entry.ArchiveEntryToExtract.FullName, entry.TargetFilePath, 3));
                                    return false;
                                }
                                else
                                {
                                    lvExtractedFilesCounter++;
                                }
                            }
                        }
                        // The total counts every archive entry, including folders and files
                        // skipped as unchanged. A result such as 12 of 40 can therefore still mean
                        // every changed file was written.
                        Events.FireOnFileSystemEvent(string.Format("Upgrade extracted {0} files of {1} from upd archive.", lvExtractedFilesCounter, lvUpdArchive.Entries.Count));
                        lvExtractResult = true;
                    }
                }
            }
            else
            {
                Events.FireOnFileSystemEvent("UPD file " + prmUpdArchiveFile + " was not found.");
            }
            return lvExtractResult;
        }

        /// <summary>
        /// Copies only when the source exists and the target is missing or has a different MD5. A
        /// missing source does nothing and raises no exception.
        /// </summary>
        public static void CopyFileOnlyIfNewOrChanged(string prmSourceFile, string prmTargertFile)
        {
            bool lvIsOverrideFile = false;
            if (File.Exists(prmSourceFile))
            {
                if (!File.Exists(prmTargertFile))
                {
                    lvIsOverrideFile = true;
                }
                else
                {
                    using (var lvMd5 = MD5.Create())
                    {
                        string lvSourceFileHash = null;
                        string lvTargetFileHash = null;
                        using (var lvNewFile = File.OpenRead(prmSourceFile))
                        {
                            lvSourceFileHash = GetFileCheckSum(lvNewFile, lvMd5);
                        }
                        using (var lvTargetFileHashAccessor = File.OpenRead(prmTargertFile))
                        {
                            lvTargetFileHash = GetFileCheckSum(lvTargetFileHashAccessor, lvMd5);
                        }
                        if (lvSourceFileHash != lvTargetFileHash)
                        {
                            lvIsOverrideFile = true;
                        }
                    }
                }
            }
            if (lvIsOverrideFile)
            {
                File.Copy(prmSourceFile, prmTargertFile, true);
            }
        }

        /// <summary>
        /// Rewrites the package's checksum.json with the lowercased full name and MD5 of every
        /// entry, folder entries included; when names collide after lowercasing, the first hash is
        /// kept. Hashing finishes before the old checksum entry is deleted, because deleting
        /// changes the Entries collection that the loop enumerates.
        /// </summary>
        public static void GenerateCheckSumForUpdFile(string prmUpdFilePath)
        {
            Dictionary<string, string> lvDicCheckSum = new Dictionary<string, string>();
            using (var lvMd5 = MD5.Create())
            {
                Events.FireOnFileSystemEvent("Loading upd archive...");
                using (ZipArchive lvArchive = ZipFile.Open(prmUpdFilePath, ZipArchiveMode.Update))
                {
                    if (lvArchive.Entries.Count > 0)
                    {
                        // The checksum file is named after the first entry, so a first entry
                        // "Package/" gives "Package/checksum.json".
                        var lvChecksumFilePath = lvArchive.Entries[0].FullName + "checksum.json";

                        int lvEntryCounter = 1;
                        foreach (var entry in lvArchive.Entries)
                        {
                            Events.FireOnFileSystemEvent(string.Format("Generating cheksum for file {0} of {1} files...", lvEntryCounter, lvArchive.Entries.Count));
                            using (var lvAppFile = entry.Open())
                            {
                                var lvCheckSum = GetFileCheckSum(lvAppFile, lvMd5);
                                if (!lvDicCheckSum.ContainsKey(entry.FullName.ToLower()))
                                {
                                    lvDicCheckSum.Add(entry.FullName.ToLower(), lvCheckSum);
                                }
                            }
                            lvEntryCounter++;
                        }
                        Events.FireOnFileSystemEvent("Looking for old cheksum file...");
                        var lvCheckSumEntry = lvArchive.GetEntry(lvChecksumFilePath);
                        if (lvCheckSumEntry != null)
                        {
                            Events.FireOnFileSystemEvent("Deleting for old cheksum file...");
                            lvCheckSumEntry.Delete();
                        }

                        Events.FireOnFileSystemEvent("Creating new cheksum file...");
                        lvCheckSumEntry = lvArchive.CreateEntry(lvChecksumFilePath);
                        // Disposing the writer flushes the JSON into the entry; the archive is
                        // written back to disk when it is disposed.
                        using (StreamWriter lvSwCheckSumFile = new StreamWriter(lvCheckSumEntry.Open()))
                        {
                            Events.FireOnFileSystemEvent("Adding new cheksum file to UPD archive...");
                            lvSwCheckSumFile.Write(JsonConvert.SerializeObject(lvDicCheckSum, Formatting.Indented));
                        }
                    }
                    else
                    {
                        Events.FireOnFileSystemEvent("UPD file is empty.");
                    }
                }
            }
        }

        /// <summary>
        /// Returns the MD5 of the stream from its current position to the end, as uppercase hex
        /// pairs joined by hyphens, so 16 bytes give 47 characters. Every comparison in this class
        /// compares these strings, so both sides must come from here. The caller's MD5 instance is
        /// reused across calls.
        /// </summary>
        public static string GetFileCheckSum(Stream prmFileStream, MD5 prmMd5)
        {
            return BitConverter.ToString(prmMd5.ComputeHash(prmFileStream));
        }

        /// <summary>
        /// Runs the text through cmd.exe /c with no window and returns standard output. It throws
        /// with the error text whenever anything was written to standard error, even if the command
        /// succeeded; the exit code is not checked.
        /// </summary>
        public static string ExecuteCommand(string command)
        {
            ProcessStartInfo ProcessInfo;
            Process Process;
            ProcessInfo = new ProcessStartInfo("cmd.exe", "/c " + command)
            {
                CreateNoWindow = true,
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardOutput = true
            };
            Process = Process.Start(ProcessInfo);
            // Standard error is read in the background while standard output is read to the end.
            // Reading the two one after the other can block when the unread pipe fills.
            var lvErrorReader = Process.StandardError.ReadToEndAsync();
            string lvRes = Process.StandardOutput.ReadToEnd();
            Process.WaitForExit();
            // Result blocks until the background read of standard error completes.
            string lvError = lvErrorReader.Result;
            if (!string.IsNullOrEmpty(lvError))
            {
                Process.Close();
                throw new Exception(lvError);
            }
            Process.Close();
            return lvRes;
        }
         
    }
}
