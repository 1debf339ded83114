/*
 * Downloads one upgrade package at a time with WebClient into a Downloads folder under the upgrade
 * path and reports progress and outcome through public properties that callers read. StartDownload
 * resets that state, writes a log record and starts the asynchronous transfer. The progress
 * handler then updates the percentage, and the completion handler either deletes the partial file
 * on cancel or checks the file's MD5 checksum against the selected upgrade's FileHash. The
 * completion handler then disposes the client so another download can start. The static
 * OnlineLorviNorLogItem is shared by all instances; AddLorviNorLogRecord stamps it with an action
 * type and posts it as JSON on a background task.
 */
using LorviNor.Contract;
using LorviNor.Classes;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Threading.Tasks;
using Newtonsoft.Json;

namespace LorviNor.WebSite.BL
{
    public class clsMngIns_LorviNorDownload
    {
        /// <summary>
        /// A non-null client means a download is running; StartDownload refuses a second request
        /// until the completion handler disposes it and sets it back to null.
        /// </summary>
        private WebClient webClient;

        /// <summary>
        /// Kept so the checksum check in the completion handler can compare against its FileHash.
        /// </summary>
        private clsAvailableUpdate selectedUpgrade;

        /// <summary>
        /// Static, so one log item is shared by every instance; while it is null,
        /// AddLorviNorLogRecord does nothing.
        /// </summary>
        public static clsOnlineLorviNorLogItem OnlineLorviNorLogItem;

        public string ProgressPercentage { get; set; }
        /// <summary>
        /// Holds a language resource key rather than display text; StartDownload sets it to null
        /// when a download begins.
        /// </summary>
        public string ResultMessageLangKey { get; set; }
        public string OriginalErrorMessage { get; set; }

        public bool IsDownloadActive { get; set; }
        public bool IsDownloadCompletedSuccessfully { get; set; }
        public bool IsDownloadCanceled { get; set; }

        public string SavedFileName { get; set; }

        /// <summary>
        /// Start the Download process
        /// </summary>
        /// <param name="prmSelectedUpgrade"></param>
        public void StartDownload(clsAvailableUpdate prmSelectedUpgrade)
        {
            if (webClient == null)
            {
                // A blank FullVersionNumber is rejected because it forms part of the source path
                // and the log record.
                if (prmSelectedUpgrade != null && !string.IsNullOrWhiteSpace(prmSelectedUpgrade.FullVersionNumber))
                {
                    // Starting Download
                    ProgressPercentage = "0";
                    selectedUpgrade = prmSelectedUpgrade;

                    IsDownloadActive = true;
                    IsDownloadCanceled = false;
                    IsDownloadCompletedSuccessfully = false;
                    ResultMessageLangKey = null;
                    OriginalErrorMessage = null;

                    webClient = new WebClient();

                    webClient.DownloadProgressChanged += WebClient_DownloadProgressChanged;
                    webClient.DownloadFileCompleted += WebClient_DownloadFileCompleted;

                    //Set the DownloadGuid
                    var downloadGuid = Guid.NewGuid().ToString();

                    //Log LorviNor Download Starting
                    if (OnlineLorviNorLogItem != null)
                    {
                        // The same GUID is used as the log session ID and as the saved file name,
                        // so log entries can be matched to the file on disk.
                        OnlineLorviNorLogItem.SessionID = downloadGuid;
                        OnlineLorviNorLogItem.Version = prmSelectedUpgrade.FullVersionNumber;
                    }

                    AddLorviNorLogRecord(Contract.Enums.eUpgradeActionTypes.DownloadRequestedOrDownloadResume);

                    // A DeviceTypeID of 0 makes clsGlobals.SetUpgradeDeviceType run on the upgrade
                    // before the ID is put into the source path.
                    if (prmSelectedUpgrade.DeviceTypeID == 0)
                        clsGlobals.SetUpgradeDeviceType(prmSelectedUpgrade);

                    //Source
                    string targetFileLocation = clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "lorvinor/" + $"{prmSelectedUpgrade.FullVersionNumber}_{prmSelectedUpgrade.DeviceTypeID}");

                    //Target
                    this.SavedFileName = Path.Combine(clsMngStat_AppSettings.UpgradePath, "Downloads");
                    if (!Directory.Exists(this.SavedFileName))
                    {
                        Directory.CreateDirectory(this.SavedFileName);
                    }

                    // The file name is the GUID plus ".upd", so every download writes a new file
                    // rather than overwriting an earlier one.
                    this.SavedFileName = Path.Combine(this.SavedFileName, $"{downloadGuid}.upd");

                    // Returns at once; progress and the final result arrive only through the two
                    // handlers attached above.
                    webClient.DownloadFileAsync(new Uri(targetFileLocation), this.SavedFileName);
                }
                else
                {
                    this.ResultMessageLangKey = "AP_LorviNor_Download_Invalid_Upgrade_Info";
                }
            }
            else
            {
                this.ResultMessageLangKey = "AP_LorviNor_Download_Already_In_Progress";
            }
        }

        /// <summary>
        /// Called to End/Stop the Download in when director canceled
        /// </summary>
        public void CancelDownload()
        {
            // CancelAsync leads to the completion handler running with Cancelled set, and that
            // handler clears the client and the active flag; with no client, only the flag is
            // cleared here.
            if (webClient != null)
            {
                webClient.CancelAsync();
            }
            else
            {
                IsDownloadActive = false;
            }
        }

        private void WebClient_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            ProgressPercentage = e.ProgressPercentage.ToString();
        }

        private void WebClient_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
        {
            // On cancel, the partial file is deleted and no log record is sent.
            if (e.Cancelled)
            {
                IsDownloadCanceled = true;
                this.ResultMessageLangKey = "AP_LorviNor_Download_Canceled";

                //Delete the downloaded file
                if (File.Exists(this.SavedFileName))
                {
                    File.Delete(this.SavedFileName);
                }
            }
            else
            {
                // The checksum step runs before e.Error is checked, so when an error is present
                // its key replaces whichever key this step chose.
                if (this.isDownloadedFileValid())
                {
                    IsDownloadCompletedSuccessfully = true;
                    this.ResultMessageLangKey = "AP_LorviNor_Download_Completed_Successfully";
                    AddLorviNorLogRecord(Contract.Enums.eUpgradeActionTypes.DownloadRequestCompletedSuccessfully);
                }
                else
                {
                    this.ResultMessageLangKey = "AP_LorviNor_Downloaded_File_Is_Invalid";

                }

                if (e.Error != null)
                {
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(e.Error, "clsMngStat_LorviNorDownload. WebClient_DownloadFileCompleted");
                    OriginalErrorMessage = e.Error.Message;
                    this.ResultMessageLangKey = "AP_LorviNor_Download_Error";
                }
            }

            // Disposing the client and setting it to null is what lets StartDownload accept the
            // next request.
            if (webClient != null)
            {
                webClient.Dispose();
                webClient = null;
                IsDownloadActive = false;
            }
        }

        /// <summary>
        /// Returns true only when an upgrade is selected, the saved file exists, and the helper's
        /// MD5 checksum string equals FileHash under ordinary string equality.
        /// </summary>
        private bool isDownloadedFileValid()
        {
            var bRetResult = false;

            if (selectedUpgrade != null)
            {
                if (File.Exists(SavedFileName))
                {
                    using (var md5 = MD5.Create())
                    using (var stream = File.OpenRead(SavedFileName))
                    {
                        if (clsMngStat_FileSystemHelpers.GetFileCheckSum(stream, md5) == selectedUpgrade.FileHash)
                        {
                            bRetResult = true;
                        }
                    }
                }
            }

            return bRetResult;
        }

        /// <summary>
        /// Sends a POST request to http://[Server URL (clsMngStat_AppSettings.WebServerURL)]/Services/AllServices.svc/AddLorviNorLogRecord (OnlineLorviNorLogItem serialized in the request body)
        /// </summary>
        /// <param name="prmUpgradeActionType"></param>
        public static void AddLorviNorLogRecord(Contract.Enums.eUpgradeActionTypes prmUpgradeActionType)
        {
            // Without both the log item and a server URL, the call is silently skipped.
            if (OnlineLorviNorLogItem != null && clsMngStat_AppSettings.WebServerURL != null)
            {
                // Changes the shared static item, so this action type stays on it until the next
                // call.
                OnlineLorviNorLogItem.ActionType = prmUpgradeActionType;

                Dictionary<string, object> Parameters = new Dictionary<string, object>()
                {
                    {"prmOnlineLorviNorLogItem", OnlineLorviNorLogItem }
                };

                // Serialized on the calling thread before the task starts, so the request carries
                // the item as it is now, even if it changes later.
                var requestData = JsonConvert.SerializeObject(Parameters);

                // Fire-and-forget: the caller is not blocked and never sees whether the post
                // succeeded.
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/AddLorviNorLogRecord"));
                        httpWebRequest.ContentType = "text/json";
                        httpWebRequest.Method = "POST";

                        using (var streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
                        {
                            streamWriter.Write(requestData);
                            streamWriter.Flush();
                            streamWriter.Close();
                        }

                        // The response text is read but not used; only an exception changes what
                        // happens.
                        var httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                        using (var streamReader = new StreamReader(httpResponse.GetResponseStream()))
                        {
                            var responseText = streamReader.ReadToEnd();
                        }
                    }
                    catch (Exception ex)
                    {
                        // Failures are written to the local log and go no further.
                        clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_LorviNorDownload.AddLorviNorLogRecord");
                    }
                });
            }
        }
    }
}
