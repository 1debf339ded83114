/*
 * Picks the newest upgrade package that suits this device's runtime mode, looking first at package
 * files on the drives and then at an online list. When that package carries a newer web app, it
 * downloads it if needed, extracts it into the site folder, records the new web app version and
 * waits for the web service to answer. StartUpgradeApplication calls FindLatestVersionUpdFile and
 * then InstallNewLorviNorWebSiteVersionIfNeeded, which does the slow work on a background task.
 * Progress is reported through DicLorviNorRequests, keyed by a per-run Guid, and through
 * LorviNorErrorMessage. LogManagerObj must be assigned before any method runs, because every path
 * logs through it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Threading.Tasks;
using Newtonsoft.Json;
using LorviNor.Contract;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Helpers;

namespace DalraZo.Core
{
  public class clsMngStat_LorviNor
  {
    #region enums */

    /// <summary>
    /// Result of StartUpgradeApplication. UnableToFindUpgradeFilesOnFlashDrives is returned
    /// whenever no candidate was found, whether on drives or online.
    /// </summary>
    public enum eStartUpgradeAppResult
    {
      UpgradeFilesFound = 1,
      UnableToFindUpgradeFilesOnFlashDrives = 2,
    }

    #endregion

    #region static properties */

    public static string C_LorviNorFolder = Path.Combine(clsMngStat_AppSettings.LorviNorPath, "LorviNor");
    /// <summary>
    /// Folder holding VersionInfo.json and LorviNorVersion.json, which the two Get methods read and
    /// updateLorviNorVersionInfoToNewInstalledVersion overwrites.
    /// </summary>
    public static string C_CurrentVersionPath = Path.Combine(C_LorviNorFolder, "CurrentVersion");

    public static string C_UpgradeFolderOnRemovableDrive = string.Empty;
    public static string C_LorviNorSiteInstallPath = @"C:\WebApps\LorviNor.WebSite";
    public static string C_LorviNorWebAppFolderName = @"LorviNor.WebSite";

    /// <summary>
    /// Together with C_ArrUpgradeFileTypes this builds search patterns such as
    /// "LorviNor_Version_*.upd" and "LorviNor_Version_*.upatch".
    /// </summary>
    public static string C_UpgradeFilePrefix = "LorviNor_Version_";
    public static string C_UpgradeFileTypeName = "upd";
    public static string[] C_ArrUpgradeFileTypes = new string[] { "upd", "upatch" };

    public static int C_SpecialDeviceType_CriticalError = 99;

    // Explicit, so that the paths above are set when the class is first used (after the settings are read), not earlier.
    static clsMngStat_LorviNor() { }

    public static string C_VersionInfoFilename = "VersionInfo.json";
    public static string C_LorviNorFilename = "LorviNorVersion.json";

    /// <summary>
    /// Maps a run's Guid to a status string, usually a language key; progress entries append "||"
    /// and the percentage, e.g. "AP_LorviNor_WaitDownloadProgress||40". It is written from the
    /// background task.
    /// </summary>
    public static Dictionary<Guid, string> DicLorviNorRequests = new Dictionary<Guid, string>();

    /// <summary>
    /// Error language key set on a server error or a timeout; StartUpgradeApplication resets it to
    /// null.
    /// </summary>
    public static string LorviNorErrorMessage = null;

    /// <summary>
    /// Folder ID mapped to old-path to new-path pairs; created lazily by Events_OnFolderRenamed.
    /// </summary>
    private static Dictionary<string, Dictionary<string, string>> dicRenamedFolders = null;

    private const int C_GatewayMinor = 50;

    public static clsMngIns_Log LogManagerObj;

    private static string _argsStr;

    #endregion

    #region static methods

    /// <summary>
    /// Returns as soon as the background install task has started, so the result only says whether
    /// a candidate was found, not whether the web site was installed.
    /// </summary>
    public static eStartUpgradeAppResult StartUpgradeApplication(clsAvailableLorviNors prmAvailableLorviNors)
    {
      LorviNorErrorMessage = null;

      LogManagerObj.AddInfoMessageToAllLogs($"StartUpgradeApplication => Before");

      eStartUpgradeAppResult upgradeResult = eStartUpgradeAppResult.UpgradeFilesFound;

      clsLorviNorFileInfo prmUpdFileInfo = FindLatestVersionUpdFile(prmAvailableLorviNors);

      // Called even when nothing was found; in that case it does nothing.
      InstallNewLorviNorWebSiteVersionIfNeeded(prmUpdFileInfo);

      if (prmUpdFileInfo == null)
      {
        upgradeResult = eStartUpgradeAppResult.UnableToFindUpgradeFilesOnFlashDrives;
      }



      LogManagerObj.AddInfoMessageToAllLogs($"StartUpgradeApplication => After");

      return upgradeResult;
    }

    /// <summary>
    /// Keeps the highest version that suits the runtime mode, first from drive files and then from
    /// the online list, and returns null if none qualifies. Comparisons use a strict greater-than,
    /// so on a tie the candidate seen first wins and a file beats an equal online version.
    /// </summary>
    public static clsLorviNorFileInfo FindLatestVersionUpdFile(clsAvailableLorviNors prmAvailableLorviNors)
    {
      clsLorviNorFileInfo latestVersionFileInfo = null;

      DriveInfo[] arrDrives = DriveInfo.GetDrives();

      foreach (DriveInfo drive in arrDrives)
      {
        // When the setting is off, every drive is searched, fixed and network drives included.
        if (drive.DriveType == DriveType.Removable || !clsMngStat_AppSettings.UpgradesAvailableOnlyFromRemovableDrives)
        {
          string lorviNorSourceDirectory = Path.Combine(drive.Name, C_UpgradeFolderOnRemovableDrive);

          List<string> lstUpdFiles = null;

          try
          {
            // The patterns are enumerated in parallel, so the list order is not fixed; with two
            // files of equal version, which one is kept can vary.
            lstUpdFiles = C_ArrUpgradeFileTypes
                .AsParallel()
                .SelectMany(fileType => Directory.EnumerateFiles(lorviNorSourceDirectory, C_UpgradeFilePrefix + "*." + fileType))
                .ToList();
          }
          catch (Exception)
          {
            // A missing folder, a drive that is not ready or an access error makes the drive be
            // skipped.
            lstUpdFiles = null;
          }

          if (lstUpdFiles != null)
          {
            foreach (string updFileName in lstUpdFiles)
            {
              try
              {
                clsCurrentSystemVersion updFileInfo = clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(updFileName);

                if (updFileInfo != null)
                {
                  string updFileVersion = updFileInfo.FullVersion;
                  Version updFileVer = null;

                  if (Version.TryParse(updFileVersion, out updFileVer))
                  {
                    if (
                               (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Gateway && updFileVer.Minor == C_GatewayMinor)
                            || (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.TouchController && updFileVer.Minor != C_GatewayMinor)
                       )
                    {
                      if (latestVersionFileInfo == null || latestVersionFileInfo.Version == null || updFileVer > latestVersionFileInfo.Version)
                      {
                        // A drive candidate has FileName set and OnlineUpgradeInfo left null,
                        // which later means no download is needed.
                        latestVersionFileInfo = new clsLorviNorFileInfo() { Version = updFileVer, VersionInfo = updFileInfo, FileName = updFileName };
                      }
                    }
                  }
                  else
                  {
                    LogManagerObj.AddInfoMessageToLog(string.Format("Invalid Udp File Version String => {0}", updFileName), eLogActionType.LorviNorInvalidUdpFileVersion);
                  }
                }
                else
                {
                  LogManagerObj.AddInfoMessageToLog(string.Format("Invalid Udp File => {0}", updFileName), eLogActionType.LorviNorInvalidUdpFile);
                }
              }
              catch (Exception ex)
              {
                // One unreadable file is logged without stopping the scan of the remaining files.
                LogManagerObj.AddExceptionMessageToLog(ex, string.Format("Error in upd file => {0}", updFileName));
              }
            }
          }
        }
      }

      if (prmAvailableLorviNors != null && prmAvailableLorviNors.LstAvailableUpgrates != null && prmAvailableLorviNors.LstAvailableUpgrates.Count > 0)
      {
        foreach (var currOnlineUpgradeInfo in prmAvailableLorviNors.LstAvailableUpgrates)
        {
          if (currOnlineUpgradeInfo.CurrentSystemVersion != null)
          {
            string onlineLorviNorVersion = currOnlineUpgradeInfo.CurrentSystemVersion.FullVersion;
            Version onlineLorviNorVer = null;

            // Online entries whose version cannot be parsed are skipped without logging, unlike
            // drive files.
            if (Version.TryParse(onlineLorviNorVersion, out onlineLorviNorVer))
            {
              if (
                       (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Gateway && onlineLorviNorVer.Minor == C_GatewayMinor)
                    || (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.TouchController && onlineLorviNorVer.Minor != C_GatewayMinor)
               )
              {
                if (latestVersionFileInfo == null || latestVersionFileInfo.Version == null || onlineLorviNorVer > latestVersionFileInfo.Version)
                {
                  // An online candidate has no FileName yet; the background task fills it in after
                  // downloading.
                  latestVersionFileInfo = new clsLorviNorFileInfo() { Version = onlineLorviNorVer, VersionInfo = currOnlineUpgradeInfo.CurrentSystemVersion, OnlineUpgradeInfo = currOnlineUpgradeInfo };
                }
              }
            }
          }
        }
      }
      return latestVersionFileInfo;
    }

    /// <summary>
    /// Decides on the calling thread whether the web site needs updating, then does the download,
    /// copy and wait on a background task. An update is needed only when the package version is
    /// above the installed system version and the package's web app version is above the recorded
    /// one. Even when no update is needed, the task still waits for the web service to answer.
    /// </summary>
    public static void InstallNewLorviNorWebSiteVersionIfNeeded(clsLorviNorFileInfo prmUpdFileInfo)
    {
      if (prmUpdFileInfo != null && prmUpdFileInfo.VersionInfo != null)
      {
        // The Version constructor throws, unlike TryParse, when FullVersion is not a valid
        // version; that exception reaches the caller because it happens outside the task.
        Version currentVersion = new Version(GetCurrentVersionInfo().FullVersion);

        bool isLorviNorWebSiteUpdateNeeded = false;

        clsLorviNorVersionInfo currLorviNorVersionInfo = null;

        if (prmUpdFileInfo.Version > currentVersion)
        {
          currLorviNorVersionInfo = GetCurrentLorviNorVersionInfo();

          Version lorviNorWebAppVersion;

          if (Version.TryParse(prmUpdFileInfo.VersionInfo.LorviNorWebAppVersion, out lorviNorWebAppVersion))
          {
            Version currentLorviNor;

            if (Version.TryParse(currLorviNorVersionInfo.Version, out currentLorviNor))
            {
              if (lorviNorWebAppVersion > currentLorviNor)
              {
                isLorviNorWebSiteUpdateNeeded = true;
              }
            }
            else
            {
              LogManagerObj.AddInfoMessageToLog(string.Format("Invalid currLorviNorVersionInfo File Version String => {0}", currLorviNorVersionInfo.Version), eLogActionType.LorviNorInvalidUdpFileVersion);
            }

          }
          else
          {
            LogManagerObj.AddInfoMessageToLog(string.Format("Invalid LorviNorWebAppVersion File Version String => {0}", prmUpdFileInfo.VersionInfo.LorviNorWebAppVersion), eLogActionType.LorviNorInvalidUdpFileVersion);
          }
        }

        Guid currGuid = Guid.NewGuid();
        // The entry is added with a null status before the task starts, so callers polling by Guid
        // can already find it.
        DicLorviNorRequests.Add(currGuid, null);

        Task.Factory.StartNew(() =>
        {
          LogManagerObj.AddInfoMessageToAllLogs($"LorviNor - Upgrade lorvinor web site => Before");

          try
          {

            if (isLorviNorWebSiteUpdateNeeded)
            {
              // Online candidates must first be downloaded; the returned path replaces FileName
              // and is null on failure.
              if (prmUpdFileInfo.OnlineUpgradeInfo != null)
              {
                LogManagerObj.AddInfoMessageToAllLogs($"LorviNor - downloadOnlineUpgradeFile => Before");
                prmUpdFileInfo.FileName = downloadOnlineUpgradeFile(prmUpdFileInfo, currGuid);
                LogManagerObj.AddInfoMessageToAllLogs($"LorviNor - downloadOnlineUpgradeFile => After");
              }

              // After a failed download FileName is null and the copy is skipped, but the wait for
              // the web app below still runs.
              if (prmUpdFileInfo.FileName != null && File.Exists(prmUpdFileInfo.FileName))
              {
                LogManagerObj.AddInfoMessageToAllLogs($"LorviNor - CopyLastVersion => Before");
                // Extracting comes before recording the version, so if extraction throws,
                // LorviNorVersion.json keeps the old version and a later run tries again.
                copyLastVersion(prmUpdFileInfo.FileName, currGuid);
                LogManagerObj.AddInfoMessageToAllLogs($"LorviNor - CopyLastVersion => After");

                LogManagerObj.AddInfoMessageToAllLogs($"LorviNor - UpdateLorviNorVersionInfoToNewInstalledVersion => Before");
                updateLorviNorVersionInfoToNewInstalledVersion(currLorviNorVersionInfo, prmUpdFileInfo.VersionInfo);
                LogManagerObj.AddInfoMessageToAllLogs($"LorviNor - UpdateLorviNorVersionInfoToNewInstalledVersion => After");
              }
            }

            LogManagerObj.AddInfoMessageToAllLogs($"LorviNor - WaitForLorviNorWebAppToRespond => Before");
            waitForLorviNorWebAppToRespond(currGuid);
            LogManagerObj.AddInfoMessageToAllLogs($"LorviNor - WaitForLorviNorWebAppToRespond => After");
          }
          catch (Exception ex)
          {
            LorviNorErrorMessage = "AP_LorviNor_ServerError";
            LogManagerObj.AddExceptionMessageToLog(ex, "Upgrade lorvinor web site");
          }
          finally
          {
            // Clear empties the whole dictionary, not just this run's entry.
            DicLorviNorRequests.Clear();
          }

          LogManagerObj.AddInfoMessageToAllLogs($"Upgrade lorvinor web site => After");
        });
      }
    }

    /// <summary>
    /// Asks the service to start downloading the chosen version, identified by its file hash, then
    /// polls until the download ends. It returns the saved file path, or null on any failure, after
    /// setting an error status. If the service URL is blank it returns null and leaves the status
    /// unchanged.
    /// </summary>
    private static string downloadOnlineUpgradeFile(clsLorviNorFileInfo prmUpdFileInfo, Guid prmGuid)
    {
      string retFileFullName = null;

      try
      {
        if (!String.IsNullOrWhiteSpace(clsMngStat_AppSettings.LorviNorServiceURL))
        {
          var request = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.LorviNorServiceURL, "LorviNor_StartLorviNorDownload"));
          request.ContentType = "text/json";
          request.Method = "POST";

          // Serialized as
          // {"prmSelectedUpgrade":{"prmSelectedUpgradeVersion":...,"prmFileHash":...}}.
          var param = new Dictionary<string, object>
                {
                    { "prmSelectedUpgrade", new {
                                           prmSelectedUpgradeVersion = prmUpdFileInfo.VersionInfo.FullVersion,
                                           prmFileHash = prmUpdFileInfo.OnlineUpgradeInfo.FileHash }
                    }
                };

          using (var streamWriter = new StreamWriter(request.GetRequestStream()))
          {
            string json = JsonConvert.SerializeObject(param);

            streamWriter.Write(json);
            streamWriter.Flush();
            streamWriter.Close();
          }

          using (var streamReader = new StreamReader(request.GetResponse().GetResponseStream()))
          {
            var result = streamReader.ReadToEnd();

            dynamic invokeResult = JsonConvert.DeserializeObject(result);

            // A ProgressPercentage in the response is taken as the sign that the download started;
            // the property names must match the service's JSON exactly.
            if (invokeResult != null && invokeResult.reponseObj != null && invokeResult.reponseObj.ProgressPercentage != null)
            {
              DicLorviNorRequests[prmGuid] = $"AP_LorviNor_WaitDownloadProgress||{invokeResult.reponseObj.ProgressPercentage}";

              retFileFullName = waitForOnlineUpgradeDownloadToComplete(prmGuid);
            }
            else
            {
              retFileFullName = null;

              if (invokeResult != null && invokeResult.reponseObj != null && invokeResult.reponseObj.ResultMessageLangKey != null)
              {
                // A language key supplied by the service is shown as the status in place of the
                // generic download error.
                DicLorviNorRequests[prmGuid] = (string)invokeResult.reponseObj.ResultMessageLangKey;
              }
              else
              {
                DicLorviNorRequests[prmGuid] = "AP_LorviNor_Download_Error";
              }
            }
          }
        }
      }
      catch (Exception ex)
      {
        retFileFullName = null;
        DicLorviNorRequests[prmGuid] = "AP_LorviNor_Download_Error";
        LogManagerObj.AddExceptionMessageToLog(ex, "clsMngStat_LorviNor.downloadOnlineUpgradeFile");
      }

      return retFileFullName;
    }

    /// <summary>
    /// Polls every ThreadSleepMilliseconds while the service reports an active download. No overall
    /// time limit applies; a null status, meaning an error, also ends the loop.
    /// </summary>
    private static string waitForOnlineUpgradeDownloadToComplete(Guid prmGuid)
    {
      string retFileFullName = null;

      dynamic downloadStatus = null;

      do
      {
        System.Threading.Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);

        downloadStatus = checkForOnlineUpgradeDownloadStatus(prmGuid);
      }
      while (downloadStatus != null && Convert.ToBoolean(downloadStatus.IsDownloadActive));

      if (downloadStatus != null && Convert.ToBoolean(downloadStatus.IsDownloadCompletedSuccessfully))
      {
        // The path is taken as the service reports it and is checked with File.Exists by the
        // caller.
        retFileFullName = (string)downloadStatus.SavedFileName;
      }

      return retFileFullName;
    }

    /// <summary>
    /// Posts an empty JSON object, "{}", with no Guid, so the service's current download is the one
    /// reported. It maps the reply to a status: active means progress, completed means success,
    /// otherwise the service's own key.
    /// </summary>
    private static dynamic checkForOnlineUpgradeDownloadStatus(Guid prmGuid)
    {
      dynamic retObj = null;

      try
      {
        if (!String.IsNullOrWhiteSpace(clsMngStat_AppSettings.LorviNorServiceURL))
        {
          var request = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.ParseUrl(clsMngStat_AppSettings.LorviNorServiceURL, "LorviNor_GetCurrentLorviNorDownloadProgress"));
          request.ContentType = "text/json";
          request.Method = "POST";

          var param = new Dictionary<string, object>
                {
                };

          using (var streamWriter = new StreamWriter(request.GetRequestStream()))
          {
            string json = JsonConvert.SerializeObject(param);

            streamWriter.Write(json);
            streamWriter.Flush();
            streamWriter.Close();
          }

          using (var streamReader = new StreamReader(request.GetResponse().GetResponseStream()))
          {
            var result = streamReader.ReadToEnd();

            dynamic invokeResult = JsonConvert.DeserializeObject(result);

            // A reply without ProgressPercentage counts as an error; returning null makes the
            // polling loop stop.
            if (invokeResult != null && invokeResult.reponseObj != null && invokeResult.reponseObj.ProgressPercentage != null)
            {
              retObj = invokeResult.reponseObj;

              if (Convert.ToBoolean(invokeResult.reponseObj.IsDownloadActive))
              {
                DicLorviNorRequests[prmGuid] = $"AP_LorviNor_WaitDownloadProgress||{invokeResult.reponseObj.ProgressPercentage}";
              }
              else if (Convert.ToBoolean(invokeResult.reponseObj.IsDownloadCompletedSuccessfully))
              {
                DicLorviNorRequests[prmGuid] = "AP_LorviNor_Download_Completed_Successfully";
              }
              else
              {
                DicLorviNorRequests[prmGuid] = (string)invokeResult.reponseObj.ResultMessageLangKey;
              }
            }
            else
            {
              retObj = null;
              DicLorviNorRequests[prmGuid] = "AP_LorviNor_Download_Error";
            }

          }
        }
      }
      catch (Exception ex)
      {
        retObj = null;
        DicLorviNorRequests[prmGuid] = "AP_LorviNor_Download_Error";
        LogManagerObj.AddExceptionMessageToLog(ex, "clsMngStat_LorviNor.waitForOnlineUpgradeDownloadToComplete");
      }

      return retObj;
    }

    /// <summary>
    /// Changes the passed object in place, setting UpgradeDT to local time and Version to the
    /// package's web app version, then overwrites LorviNorVersion.json with it.
    /// </summary>
    private static void updateLorviNorVersionInfoToNewInstalledVersion(clsLorviNorVersionInfo prmLorviNorVersionInfo, clsCurrentSystemVersion prmLastestFileInfo)
    {
      string LorviNorFile = Path.Combine(C_CurrentVersionPath, C_LorviNorFilename);

      prmLorviNorVersionInfo.UpgradeDT = DateTime.Now;
      prmLorviNorVersionInfo.Version = prmLastestFileInfo.LorviNorWebAppVersion;
      string fileSerializedData = clsHelperMngStat_Serialization.JsonSerializeNewton(prmLorviNorVersionInfo);

      File.WriteAllText(LorviNorFile, fileSerializedData);
    }

    /// <summary>
    /// The timer starts when the method is entered. The loop ends when the service answers OK, or
    /// when elapsed seconds reach MaxWaitForLorviNorWebAppToRespondInSeconds. On timeout only
    /// LorviNorErrorMessage changes; the status entry stays at the waiting key until the task
    /// clears the dictionary.
    /// </summary>
    private static void waitForLorviNorWebAppToRespond(Guid prmGuid)
    {
      DateTime maxWaitTime = DateTime.Now;

      DicLorviNorRequests[prmGuid] = "AP_LorviNor_Waiting_For_WebApp_Respond";

      while (!getLorviNorServiceResponse())
      {
        if ((DateTime.Now - maxWaitTime).TotalSeconds >= clsMngStat_AppSettings.MaxWaitForLorviNorWebAppToRespondInSeconds)
        {
          LorviNorErrorMessage = "AP_LorviNor_TIMEOUT";
          break;
        }

        System.Threading.Thread.Sleep(clsMngStat_AppSettings.ThreadSleepMilliseconds);
      }
    }

    private static bool getLorviNorServiceResponse()
    {
      bool bRes = false;

      try
      {
        // Unlike the download calls, the URL is built by appending "/GetServerDate" directly. A
        // failed request is logged and reported as false, so each failed probe adds a log entry.
        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.LorviNorServiceURL + "/GetServerDate");
        request.Method = "POST";
        request.ContentLength = 0;

        using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
        {
          // HttpWebRequest throws for most error status codes, so those arrive in the catch block
          // rather than here.
          if (response.StatusCode == HttpStatusCode.OK)
          {
            bRes = true;
          }
        }
      }
      catch (Exception ex)
      {
        LogManagerObj.AddExceptionMessageToLog(ex, "getLorviNorServiceResponse()");
      }

      return bRes;
    }

    /// <summary>
    /// Uses a single mapping: archive entries under the partial path go to
    /// C_LorviNorSiteInstallPath. The partial path is lower-cased with forward slashes, e.g.
    /// "LorviNor.WebSite" becomes "lorvinor.website".
    /// </summary>
    private static void copyLastVersion(string prmLastVersionUpdFile, Guid prmGuid)
    {
      Dictionary<string, clsTargetPathInfo> dicUpdFileForCopy = new Dictionary<string, clsTargetPathInfo>()
            {
                {
                 C_LorviNorSiteInstallPath,
                 new clsTargetPathInfo(){ 
                     PartialTargetPath = C_LorviNorWebAppFolderName.ToLower().Replace("\\", "/"), 
                     FullTargetPath =  C_LorviNorSiteInstallPath}
                }};

      clsMngStat_FileSystemHelpers.ExtractFilesFromUpdArchive(prmLastVersionUpdFile, dicUpdFileForCopy);
    }

    /// <summary>
    /// Paths are stored lower-cased without a trailing backslash, e.g. "C:\Sites\A\" becomes
    /// "c:\sites\a". Dictionary.Add throws if the same old path is recorded twice for one folder
    /// ID.
    /// </summary>
    private static void Events_OnFolderRenamed(string prmFolderID, string prmFolderPath, string prmNewFolderPath)
    {
      if (dicRenamedFolders == null)
      {
        dicRenamedFolders = new Dictionary<string, Dictionary<string, string>>();
      }

      if (!dicRenamedFolders.ContainsKey(prmFolderID))
      {
        dicRenamedFolders.Add(prmFolderID, new Dictionary<string, string>());
      }

      dicRenamedFolders[prmFolderID].Add(prmFolderPath.ToLower().TrimEnd('\\'), prmNewFolderPath.ToLower().TrimEnd('\\'));
    }

    /// <summary>
    /// True when the second "/" segment equals the web app folder name, ignoring case. For
    /// "root/LorviNor.WebSite/bin/x.dll" this gives true, while for "LorviNor.WebSite/x" it gives
    /// false. Empty segments are dropped, so a leading slash does not shift the count.
    /// </summary>
    private static bool isLorviNorWebSiteFile(string prmFilePath)
    {
      bool res = false;

      if (!string.IsNullOrWhiteSpace(prmFilePath))
      {
        string[] arrFolderNames = prmFilePath.Split(new string[] { "/" }, StringSplitOptions.RemoveEmptyEntries);

        if (arrFolderNames.Length > 1 && arrFolderNames[1].ToLower() == C_LorviNorWebAppFolderName.ToLower())
        {
          res = true;
        }
      }

      return res;
    }

    /// <summary>
    /// Returns an object whose Version is "N/A" when VersionInfo.json is missing; otherwise it
    /// returns the file's contents.
    /// </summary>
    public static clsCurrentSystemVersion GetCurrentVersionInfo()
    {
      clsCurrentSystemVersion currVersion = new clsCurrentSystemVersion() { Version = "N/A" };

      string currVersionInfoFile = Path.Combine(C_CurrentVersionPath, C_VersionInfoFilename);

      if (File.Exists(currVersionInfoFile))
      {
        using (StreamReader reader = File.OpenText(currVersionInfoFile))
        {
          currVersion = (clsCurrentSystemVersion)new JsonSerializer().Deserialize(reader, typeof(clsCurrentSystemVersion));
        }
      }

      return currVersion;
    }

    public static clsLorviNorVersionInfo GetCurrentLorviNorVersionInfo()
    {
      clsLorviNorVersionInfo currVersion = new clsLorviNorVersionInfo() { Version = "0.0.0.0" };

      string currVersionInfoFile = Path.Combine(C_CurrentVersionPath, C_LorviNorFilename);

      if (File.Exists(currVersionInfoFile))
      {
        using (StreamReader reader = File.OpenText(currVersionInfoFile))
        {
          currVersion = (clsLorviNorVersionInfo)new JsonSerializer().Deserialize(reader, typeof(clsLorviNorVersionInfo));
        }
      }

      return currVersion;
    }

    #endregion
  }
}
