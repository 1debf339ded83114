/*
 * Runs the gateway's periodic history collection through one shared SelleTor.HistoryCollectorAPI
 * and keeps a short log of its progress. Init must run first: it builds the collector, subscribes
 * OnCollectProgress to collector notifications, and creates the log queue and the FTP uploader
 * settings object. Each StartCollect call reloads external device settings and asks
 * SelectCollectingType whether a full data run, an alarms-only run or nothing is due. For a run,
 * it builds a per-house map of history tables and hands it, with FeedCast silo IDs, to the
 * collector. Progress notifications update IsRunning, the saved collect timestamps and the last
 * file per house, and are forwarded to OnDataCollectStateChanged subscribers. SaveCollect stores
 * settings in the gateway database and writes the FTP upload settings to an encrypted file, and
 * weight lines read by ComManager from a serial device are passed to the collector.
 */
using Newtonsoft.Json;
using SelleTor;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using DalraZo.Core;
using DalraZo.Core.Collect;
using DalraZo.Helpers;
using DalraZo.Helpers.Logger;
using DalraZo.Helpers.Validation;
using DalraZo.GatewayBL.ExternalDevices.OpticFlock;
using SelleTor.Model;
using Velvono.Interfaces;
using DalraZo.Contract;
using DalraZo.Helpers.Security;
using System.Threading;

namespace DalraZo.GatewayBL.Collect
{
    /// <summary>
    /// Every member is static, so one collection state, log and collector are shared by the whole
    /// process.
    /// </summary>
    public class clsSvc_Collect
    {
        /// <summary>
        /// House type - for AC2000
        /// </summary>
        public const string AC2000Type = "ac2000";

        /// <summary>
        /// House type - for Superguard
        /// </summary>
        public const string SuperguardType = "superguard";

        /// <summary>
        /// House type - for Element
        /// </summary>
        public const string ElementType = "element";

        /// <summary>
        /// House type - for PlatinumPlus
        /// </summary>
        public const string PlatinumType = "platinum_plus";


        /// <summary>
        /// Gives a newest-first snapshot of the progress log. Reverse plus ToList builds a new
        /// list, so callers cannot change the queue, and before Init creates the queue an empty
        /// list is returned.
        /// </summary>
        public static List<clsDataCollectLogRecord> QueLogRecords
        {
            get
            {
                List<clsDataCollectLogRecord> lstData = new List<clsDataCollectLogRecord>();
                if (queLogRecords != null)
                {
                    lstData = queLogRecords.Reverse().ToList();
                }

                return lstData;
            }

        }

        /// <summary>
        /// This function indicates if collection is running
        /// </summary>
        public static bool IsRunning { get; private set; }

        /// <summary>
        /// Raised synchronously inside OnCollectProgress, only for main-screen notifications, with
        /// the notification and the newest-first log.
        /// </summary>
        public static event Core.Collect.OnDataCollectStateChangedEventHandler OnDataCollectStateChanged;

        /// <summary>
        /// Collect data types
        /// </summary>
        private enum CollectType
        {
            /// <summary>
            /// No data collect
            /// </summary>
            None,

            /// <summary>
            /// Collect main screen data
            /// </summary>
            CollectData,

            /// <summary>
            /// Collect only alarms for web site
            /// </summary>
            CollectAlarms,
        }

        /// <summary>
        /// Null until Init; each method here that uses it checks for null first and then reports
        /// false or a default result.
        /// </summary>
        private static SelleTor.HistoryCollectorAPI collector;
        /// <summary>
        /// One settings object reused across saves; SaveCollectDataInEncryptedFile fills it and
        /// serializes it whole to JSON.
        /// </summary>
        private static clsExportConfigToFtpDataUploader m_ExportConfigToFtpDataUploader;
        /// <summary>
        /// Start time of the last full data run. Its default, DateTime.MinValue, makes the first
        /// SelectCollectingType call choose a data run.
        /// </summary>
        private static DateTime m_LastTimeCollectDATA;
        /// <summary>
        /// Start time of the last alarms-only run, with the same MinValue start, so the first
        /// eligible check selects alarms.
        /// </summary>
        private static DateTime m_LastTimeCollectOnlyAlarms;
        /// <summary>
        /// Set by Init and used by every catch block here; it is also handed to ComManager.
        /// </summary>
        public static clsMngIns_Log LogManagerObj;
        private static Task m_TaskOpticFlockCollect;
        /// <summary>
        /// Replaced from the "OpticFlock" device entry on each StartCollect; the connect task and
        /// the "$DT;0" reply both read its first house.
        /// </summary>
        private static RootOpticFlockSettings m_rootOpticFlockSettings;

        /// <summary>
        /// Bounded to 60 records by OnCollectProgress, oldest first.
        /// </summary>
        private static Queue<clsDataCollectLogRecord> queLogRecords;

        // this boolean toggles the execution of camera-specific external devices requests
        public static bool bFlockToggle = false;

        /// <summary>
        /// Init collect service
        /// </summary>
        public static void Init(clsMngIns_Log prmLogManagerObj)
        {
            // Must run before the other members, because the collector, log queue and uploader
            // stay null until here. The collector gets the RNBL working folder and the same
            // house-number-to-engine map that StartCollect reads later.
            LogManagerObj = prmLogManagerObj;
            collector = new SelleTor.HistoryCollectorAPI(clsMngStat_AppSettings.RNBLWorkingFolder, clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber);

            SelleTor.CollectorEvents.CollectorNotification += OnCollectProgress;
            queLogRecords = new Queue<clsDataCollectLogRecord>();

            m_ExportConfigToFtpDataUploader = new clsExportConfigToFtpDataUploader();
        }


        /// <summary>
        /// Write to collect log
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private static void OnCollectProgress(object sender, SelleTor.Model.CollectorNotificationEventArgs e)
        {
            // Runs for each collector notification. The log entry is queued and subscribers are
            // notified before the switch, so handlers see IsRunning and the saved timestamps as
            // they were before this notification.
            if (e.CollectType == SelleTor.Model.CollectTypeEnum.MainScreen) // Main data collection - dont copy other collectors data to Collection Log
            {
                // add log
                clsDataCollectLogRecord objDataCollectLogRecord = new clsDataCollectLogRecord(e.Message);

                // Caps the log at 60 records. With 60 already queued, the oldest is dropped before
                // the new one is added, so the count stays at 60.
                if (queLogRecords.Count >= 60)
                {
                    // remove record if full 
                    queLogRecords.Dequeue();
                }

                queLogRecords.Enqueue(objDataCollectLogRecord);

                // Subscribers get a freshly built newest-first list from QueLogRecords, not the
                // queue itself.
                OnDataCollectStateChanged.Invoke(e, QueLogRecords);
                // save data
                try
                {
                    // Exceptions in the state handling, such as a file name with no house number,
                    // are logged here and do not stop later notifications.
                    switch (e.CollectState)
                    {
                        case SelleTor.Model.CollectStateEnum.Started:
                            {
                                IsRunning = true;

                                // A new empty map is made at each start, so DicLastCollectFiles
                                // holds only files sent by the current run. The start time and the
                                // cleared map are saved to the database right away.
                                clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.DicLastCollectFiles = new Dictionary<int, string>();
                                clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.LastStartDT = DateTime.Now;
                                clsMngStat_GatewayDB.SaveCollectData(clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj);
                                break;
                            }

                        case SelleTor.Model.CollectStateEnum.FileSent:
                            {

                                // The regex takes the digits after "_HOUSE_", or after a path
                                // separator plus "H", up to the next underscore; a name ending
                                // "\H7_x.xlsx" yields 7. With no match, Groups[1].Value is empty
                                // and int.Parse throws, which the catch below logs. A later file
                                // for the same house replaces the earlier entry, and the map is
                                // not saved in this case.
                                string strFilename = e.FileName;


                                // get house number: "..._HOUSE_2_RoomNumber_0.txt" (.xml, .json), "...\H2_20240131-120000.xlsx"
                                int nHouseNumber = int.Parse(System.Text.RegularExpressions.Regex.Match(strFilename, @"(?:_HOUSE_|[\\/]H)(\d+)_").Groups[1].Value);

                                // Save last file name per house
                                clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.DicLastCollectFiles[nHouseNumber] = strFilename;

                                break;
                            }

                        case SelleTor.Model.CollectStateEnum.Cancelled:
                            {
                                IsRunning = false;
                                break;
                            }

                        case SelleTor.Model.CollectStateEnum.Completed:
                            {
                                IsRunning = false;

                                // The completion time is set on the in-memory settings object;
                                // unlike Started, no SaveCollectData call follows in this case.
                                clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.LastCollectDT = DateTime.Now;

                                break;
                            }

                        case SelleTor.Model.CollectStateEnum.Failed:
                            {
                                IsRunning = false;
                                break;
                            }
                        case SelleTor.Model.CollectStateEnum.Progress:
                            {
                                break;
                            }


                    }
                }
                catch (Exception ex)
                {
                    LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_Collect.OnCollectProgress");
                }
            }

        }

        //===============================================================


        /// <summary>
        /// Save data for collection
        /// </summary>
        /// <param name="prmSettingsObj">Collect settings</param>
        public static List<clsValidationNotification> SaveCollect(clsCollectSettings prmSettingsObj)
        {
            // Clears LocalFolderForSavedFile on the settings passed in and saves without testing
            // the FTP connection.
            prmSettingsObj.LocalFolderForSavedFile = null;

            return SaveCollect(prmSettingsObj, false);

        }


        /// <summary>
        /// Save data for collection
        /// </summary>
        /// <param name="prmSettingsObj">Collect settings</param>
        public static List<clsValidationNotification> SaveCollect(clsCollectSettings prmSettingsObj, bool prmIsValidateConnection)
        {
            // Nothing is saved unless the list is still empty. When prmIsValidateConnection is set
            // and the FTP test fails, one notification carrying the failure code is added and the
            // method returns. Exceptions are logged only and are not added to the list.
            List<clsValidationNotification> lstErrors = new List<clsValidationNotification>();

            try
            {
                if (prmIsValidateConnection)
                {
                    FTPConnectionResult lstConnectionErrors = TestFtpConnection(prmSettingsObj);

                    if (!lstConnectionErrors.Success)
                    {
                        // The failure code is cast to int and sent as text, so a code of 3 becomes
                        // "3".
                        lstErrors.Add(new clsValidationNotification("ErrorMessage", ((int)lstConnectionErrors.ErrorMessage).ToString()));
                    }
                }

                if (lstErrors.Count == 0)
                {
                    // save settings in db
                    clsMngStat_GatewayDB.SaveCollectData(prmSettingsObj);
                    // Failures in the file write are logged inside it and do not undo the database
                    // save just made.
                    SaveCollectDataInEncryptedFile(prmSettingsObj);
                }
            }
            catch (Exception ex)
            {
                LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_Collect.SaveCollect");
            }
            return lstErrors;
        }

        /// <summary>
        /// Fills the shared uploader settings from prmSettingsObj, serializes them to JSON,
        /// encrypts the text with the gateway secret key and replaces the fixed settings file with
        /// the result. It relies on Init, which creates the uploader object.
        /// </summary>
        private static void SaveCollectDataInEncryptedFile(clsCollectSettings prmSettingsObj)
        {
            try
            {
                // When the xmlSydaNix export is selected and no host was entered, a fixed host,
                // port 21, a fixed target folder and an account from configuration replace the
                // user's FTP fields. Any other case copies the user's values, even empty ones.
                if (prmSettingsObj.ExportTypes.Contains(SelleTor.Model.ExportTypeEnum.xmlSydaNix) == true && String.IsNullOrWhiteSpace(prmSettingsObj.FtpHostAddress)
                    && m_ExportConfigToFtpDataUploader != null)
                {
                    m_ExportConfigToFtpDataUploader.FtpHostAddress = "ftp.farmdata.example";
                    m_ExportConfigToFtpDataUploader.FtpPortNumber = 21;
                    // the Sydanix FTP account: the host's appSettings "SydanixFtpUserName" and "SydanixFtpPassword"
                    m_ExportConfigToFtpDataUploader.FtpUserName = ConfigurationManager.AppSettings["SydanixFtpUserName"];
                    m_ExportConfigToFtpDataUploader.FtpPassword = ConfigurationManager.AppSettings["SydanixFtpPassword"];
                    m_ExportConfigToFtpDataUploader.FtpTargetFolder = "Sydanix";
                }
                else
                {
                    m_ExportConfigToFtpDataUploader.FtpHostAddress = prmSettingsObj.FtpHostAddress;
                    m_ExportConfigToFtpDataUploader.FtpPortNumber = prmSettingsObj.FtpPortNumber;
                    m_ExportConfigToFtpDataUploader.FtpUserName = prmSettingsObj.FtpUserName;
                    m_ExportConfigToFtpDataUploader.FtpPassword = prmSettingsObj.FtpPassword;
                    m_ExportConfigToFtpDataUploader.FtpTargetFolder = prmSettingsObj.FtpTargetFolder;
                }
                // Only the first delivery type is used, cast by its numeric value to FtpType. An
                // empty list maps to NoUploadData.
                if(prmSettingsObj.DeliveryTypes.Count== 0)
                {
                    m_ExportConfigToFtpDataUploader.FtpType = SelleTor.Model.FtpType.NoUploadData;
                }
                else
                {
                    m_ExportConfigToFtpDataUploader.FtpType = (SelleTor.Model.FtpType)prmSettingsObj.DeliveryTypes[0];
                }

                string localFolderForSavedFile = clsMngStat_AppSettings.RNBLWorkingFolder;
                // The output folder is the RNBL working folder after
                // SwitchPathToDriveDIfAvailable, with "\CollectorOutput" appended.
                m_ExportConfigToFtpDataUploader.LocalFolderForSavedFile = SelleTor.Globals.SwitchPathToDriveDIfAvailable(localFolderForSavedFile);
                m_ExportConfigToFtpDataUploader.LocalFolderForSavedFile = m_ExportConfigToFtpDataUploader.LocalFolderForSavedFile + @"\CollectorOutput";
                var configJson = JsonConvert.SerializeObject(m_ExportConfigToFtpDataUploader);
                if (string.IsNullOrEmpty(configJson) == false)
                {
                    if (Directory.Exists(@"C:\FtpDataUpLoader") == false)
                    {
                        Directory.CreateDirectory(@"C:\FtpDataUpLoader");
                    }
                    var encrypted = clsMngStat_StringCipher.Encrypt(configJson, clsMngStat_GatewayDB.GetSecretKey());
                    var ftpFilePath = @"C:\FtpDataUpLoader\FtpSettings.txt";
                    StreamWriter file = null;
                    // The old file is deleted first, so although the writer opens in append mode,
                    // the file ends up holding only this ciphertext.
                    if (File.Exists(ftpFilePath))
                    {
                        File.Delete(ftpFilePath);
                    }
                    using (file = new StreamWriter(ftpFilePath, true))
                    {
                        file.Write(encrypted);
                    }
                    file.Close();

                    var readJson = File.ReadAllText(ftpFilePath);
                    var decrypted = clsMngStat_StringCipher.Decrypt(encrypted, clsMngStat_GatewayDB.GetSecretKey());
                }

            }
            catch (Exception ex)
            {
                LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_Collect.StartCollect");
            }
        }

        /// <summary>
        /// This function returns result about sydanix is include
        /// </summary>
        /// <returns></returns>
        private static bool IsMtecInclude()
        {
            // Checks the settings held in GatewayData, not a settings object passed in. It returns
            // true on the first xmlSydaNix entry and false for an empty list.
            foreach (SelleTor.Model.ExportTypeEnum objItem in clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.ExportTypes)
            {
                if (objItem == SelleTor.Model.ExportTypeEnum.xmlSydaNix)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// This function starts only alarms 
        /// </summary>
        /// <returns></returns>
        private static bool GatherOnlyAlarms()
        {
            // Builds an alarms-only table map and starts the collector with it. Returns the
            // collector's result, or false when Init has not run or anything throws. Every
            // selected house with a live engine gets an entry, empty unless the house qualifies
            // for active alarms.
            bool bolRes = false;
            string strHouseType = string.Empty;

            try
            {
                if (collector != null)
                {
                    Dictionary<int, Dictionary<int, string>> dicHouseCollectTypes = new Dictionary<int, Dictionary<int, string>>();

                    foreach (int nhouseNumber in clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.SelectedHousesForMainScreenCollection)
                    {
                        //in case startview was removed during camera collections
                        if (clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber != null && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey(nhouseNumber) && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber[nhouseNumber] != null)
                        {
                            IRNBLEngine rnblEngineObj = clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber[nhouseNumber];

                            Dictionary<string, string> dicHouseInfo = rnblEngineObj.GetHouseInfo(nhouseNumber);


                            // A missing ControllerType or ControllerVersion key throws
                            // KeyNotFoundException, which ends the whole run with false.
                            strHouseType = dicHouseInfo["ControllerType"].ToLower();
                            var controllerVersion = dicHouseInfo["ControllerVersion"].ToLower();

                            Dictionary<int, string> dicTableIds = new Dictionary<int, string>();

                            // Only "superguard" exactly, or a type starting with "platinum_plus"
                            // such as "platinum_plus_v2", gets the ActiveAlarms table. "element"
                            // and every other type keep an empty map.
                            if (clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.IsCollectActiveAlarms == true
                                && strHouseType != clsSvc_Collect.ElementType)
                            {
                                if (strHouseType == clsSvc_Collect.SuperguardType)
                                {
                                    dicTableIds.Add((int)PlatinumPlusEnum.ActiveAlarms, "ActiveAlarms");  // Active Alarms
                                }
                                else if (strHouseType.StartsWith(PlatinumType))
                                {
                                    dicTableIds.Add((int)PlatinumPlusEnum.ActiveAlarms, "ActiveAlarms"); // Active Alarms
                                }
                            }

                            dicHouseCollectTypes.Add(nhouseNumber, dicTableIds);
                        }
                    }

                    // Replaces the selection stored on the shared settings object, which is then
                    // passed to StartHistoryCollector; null is given for the FeedCast silo map.
                    clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.SelectedHistoryTablesByHouses = dicHouseCollectTypes;

                    bolRes = collector.StartHistoryCollector(clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber, clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj, null);
                }
            }
            catch (Exception ex)
            {

                LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_Collect.StartCollect");
            }

            return bolRes;
        }




        /// <summary>
        /// Select type of collecting
        /// </summary>
        /// <returns></returns>
        private static CollectType SelectCollectingType()
        {
            // A data run wins whenever IntervalInMin minutes have passed since the last one. Only
            // otherwise is an alarms run considered, at most once a minute and only when
            // IsCollectActiveAlarms is set. Example: with IntervalInMin 15, 14 minutes since the
            // last data run and 2 since the last alarms run give CollectAlarms, while at 15
            // minutes CollectData is chosen. The timestamp is updated on selection, before the run
            // starts, and a zero or negative interval picks CollectData on every call.
            CollectType res = CollectType.None;

            try
            {
                if (((DateTime.Now.Subtract(m_LastTimeCollectDATA).TotalMinutes)
                    >= clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.IntervalInMin))
                {
                    res = CollectType.CollectData;
                    m_LastTimeCollectDATA = DateTime.Now;
                }
                else
                {
                    // Check for alarms
                    if (clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.IsCollectActiveAlarms == true)
                    {
                        if ((DateTime.Now.Subtract(m_LastTimeCollectOnlyAlarms).TotalMinutes >= 1))
                        {
                            res = CollectType.CollectAlarms;
                            m_LastTimeCollectOnlyAlarms = DateTime.Now;
                        }
                    }

                }
            }
            catch (Exception ex)
            {

                LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_Collect.SelectCollectingType");
            }

            return res;
        }

        /// <summary>
        /// This function starts sample optic flock camera beats in motion
        /// </summary>
        private static void StartSampleOpticFlockCamera()
        {
            // Depends on m_rootOpticFlockSettings, which StartCollect fills from the "OpticFlock"
            // device entry; without it the method only logs and returns. The connect loop runs on
            // a task, so the caller is not held while the port is retried.
            if(m_rootOpticFlockSettings == null)
            {
                LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("In function StartSampleOpticFlockCamera but m_rootOpticFlockSettings is null");
                return;
            }

            try
            {
                m_TaskOpticFlockCollect = Task.Factory.StartNew(() =>
                                           {
                                               bool bConnectSuccess = false;
                                               // Starts ComManager's reader thread before the first
                                               // connect, so queued lines are dispatched as soon as
                                               // the connection succeeds.
                                               ComManager.Initialize(LogManagerObj);

                                               //repeat until connected.
                                               do
                                               {
                                                   // Uses only the first house's TTL.ComPort, so an
                                                   // empty lstHouses throws inside the task. A failed
                                                   // attempt waits 3 seconds and tries again.
                                                   // OpticFlockDataReceived is subscribed only after a
                                                   // successful open.
                                                   if(ComManager.ConnectToSerialPort(m_rootOpticFlockSettings.lstHouses[0].TTL.ComPort))
                                                    {
                                                            LogManagerObj.AddInfoMessageToLog("Optic flock connected");

                                                            bConnectSuccess = true;
                                                            ComManager.ReceivedData += new Notify(OpticFlockDataReceived);
                                                    }
                                                    else
                                                    {
                                                            LogManagerObj.AddInfoMessageToLog("Optic flock error connecting to com port");

                                                            bConnectSuccess = false;
                                                            Thread.Sleep(3000);
                                                    }

                                               } while (!m_TaskOpticFlockCollect.IsCanceled && bConnectSuccess == false);

                                               Thread.Sleep(3000);
                                               return;
                                           });
            }//try
            catch (Exception ex)
            {
                // Only failures in starting the task reach this block; exceptions thrown inside
                // the task stay on the task.
                if (m_TaskOpticFlockCollect != null)
                {
                    m_TaskOpticFlockCollect.Dispose();
                    m_TaskOpticFlockCollect = null;
                }

                LogManagerObj.AddExceptionMessageToLog(ex, "StartSampleOpticFlockCamera");
            }
        }

        /// <summary>
        /// Called from ComManager's reader thread for each received line. It handles two messages:
        /// "$DT;0" is answered with a stamp built from the first house's StartFlockDateTime, and
        /// lines starting "$VA;2" have their values stored and forwarded. Every other line is
        /// ignored.
        /// </summary>
        private static void OpticFlockDataReceived(String strData)
        {
            try
            {
                if (strData != string.Empty)
                {
                    string strTemp = string.Empty;

                    //set real time clock
                    if (strData.Equals("$DT;0"))
                    {
                        if (m_rootOpticFlockSettings != null)
                        {
                            // StartFlockDateTime must have a value; Value on null throws, and the
                            // outer catch logs it.
                            DateTime dateNow = m_rootOpticFlockSettings.lstHouses[0].StartFlockDateTime.Value;
                            strTemp = dateNow.ToString("yyyyMMdd");
                            // Inserting at the end appends six zeros, so the 8-digit yyyyMMdd text
                            // becomes 14 characters; the reply sends that same stamp twice.
                            strTemp = strTemp.Insert(strTemp.Length, "000000");

                            ComManager.write("$DT;2;14," + strTemp + ";14," + strTemp);
                        }


                    }
                    else if
                        (strData.StartsWith("$VA;2") == true)
                    {
                        try//try to save external devices data
                        {
                            // Fields are split on ';' and then on ','. For "$VA;2;t,X;w,2.5", the
                            // second part of field 2 ("X") is kept as the date-time text and the
                            // second part of field 3 ("2.5") as the weight. A line with too few
                            // fields throws IndexOutOfRangeException, which the catch below logs.
                            string[] splitted = strData.Split(';');
                            string[] strDateTime = splitted[2].Split(',');
                            string[] strWeight = splitted[3].Split(',');

                            // The raw text pair is stored under "OpticFloc" before the weight is
                            // parsed, so an unparsable weight is still recorded but is not
                            // forwarded.
                            string strValue = strDateTime[1];//date time
                            string[] strDataContent = new string[2];
                            strDataContent[0] = strValue;
                            strDataContent[1] = strWeight[1];

                            //group data
                            clsMngStat_GatewayDB.GatewayData.GatewayData_ExternalDevicesData.Add("OpticFloc", strDataContent);

                            if (collector != null)
                            {
                                double dKilos = 0;
                                // TryParse uses the current culture, so "2.5" reads as 2.5 only
                                // where '.' is the decimal separator. The value is then narrowed
                                // to float for the collector.
                                if (double.TryParse(strWeight[1], out dKilos))
                                {
                                    collector.SetOpticFlockValue((float)dKilos);
                                }
                            }

                        }//try
                        catch (Exception ex)
                        {
                            LogManagerObj.AddExceptionMessageToLog(ex, "Failed to parse camera return value");
                        }


                    }//if(strData.StartWith("$VA;2) == true)
                }//if(strData != string.Empty)
            }//try
            catch (Exception ex)
            {
                LogManagerObj.AddExceptionMessageToLog(ex, "OpticFlockDataReceived");
            }
        }


        /// <summary>
        /// Start or cancel collect
        /// </summary>
        public static bool StartCollect()
        {
            // Returns true when nothing is due, the alarms-only result for an alarms run, or the
            // collector's start result for a full run. A full run returns false when Init has not
            // run or it throws. External device settings are reloaded on every call, before the
            // type is chosen.
            bool res = false;
            string strHouseType = string.Empty;

            List<FeedCast> lstFeedCastHousesData = new List<FeedCast>();

            try
            {
                // A "FeedCast" entry supplies the per-house silo list, and an "OpticFlock" entry
                // replaces m_rootOpticFlockSettings. A bad entry is logged and the run goes on
                // with whatever was parsed; with no FeedCast entry the list stays empty and no
                // silo data is sent.
                foreach (KeyValuePair<string, string> item in clsMngStat_GatewayDB.GatewayData.GatewayData_ExternalDevices.DicExternalDevicesInfo)
                {
                    if(item.Key == "FeedCast")
                    {
                        RootFeedCast objRootFeedCast = JsonConvert.DeserializeObject<RootFeedCast>(item.Value);

                        lstFeedCastHousesData = objRootFeedCast.lstHouses;
                    }
                    else if (item.Key == "OpticFlock")
                    {
                        m_rootOpticFlockSettings = JsonConvert.DeserializeObject<RootOpticFlockSettings>(item.Value);
                    }
                }

            }
            catch (Exception ex)
            {

                LogManagerObj.AddExceptionMessageToLog(ex, "Failed to get FeedCast from GatewayData_ExternalDevices ");
            }

            switch (SelectCollectingType())
            {
                case CollectType.None:
                    {
                        return true;
                    }
                case CollectType.CollectAlarms:
                    {
                        return GatherOnlyAlarms();
                    }

                default:
                    {
                        try
                        {
                            if (collector != null)
                            {
                                // Each selected house with an engine gets table id 0,
                                // "MainScreenCollector", plus the optional tables below.
                                Dictionary<int, Dictionary<int, string>> dicHouseCollectTypes = new Dictionary<int, Dictionary<int, string>>();
                                Dictionary<int, Dictionary<int, int>> dicFeedCastHousesData =  new Dictionary<int, Dictionary<int, int>>();

                                foreach (int nhouseNumber in clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.SelectedHousesForMainScreenCollection)
                                {
                                    //in case stratview was removed during camera collections
                                    if (clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber != null && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey(nhouseNumber) && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber[nhouseNumber] != null)
                                    {
                                        IRNBLEngine rnblEngineObj = clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber[nhouseNumber];

                                        Dictionary<string, string> dicHouseInfo = rnblEngineObj.GetHouseInfo(nhouseNumber);


                                        // As in GatherOnlyAlarms, a missing info key throws and
                                        // the run ends with false.
                                        strHouseType = dicHouseInfo["ControllerType"].ToLower();
                                        var controllerVersion = dicHouseInfo["ControllerVersion"].ToLower();

                                        Dictionary<int, string> dicTableIds = new Dictionary<int, string>() { { 0, "MainScreenCollector" } };

                                        // IsActiveAlarm, a different setting from
                                        // IsCollectActiveAlarms below, adds AlarmHistory for types
                                        // starting with "platinum_plus" or "ac2000". "element",
                                        // "superguard" and other types get nothing from this
                                        // block.
                                        if (clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.IsActiveAlarm == true)
                                        {
                                            switch (strHouseType)
                                            {
                                                case clsSvc_Collect.ElementType:
                                                    {
                                                        break;
                                                    }
                                                case clsSvc_Collect.SuperguardType:
                                                    {
                                                        break;
                                                    }
                                                default:
                                                    {
                                                        if (strHouseType.StartsWith(clsSvc_Collect.PlatinumType))
                                                        {
                                                            dicTableIds.Add((int)PlatinumPlusEnum.AlarmHistory, "AlarmHistory");
                                                        }
                                                        else if (strHouseType.StartsWith(clsSvc_Collect.AC2000Type))
                                                        {
                                                            dicTableIds.Add((int)PlatinumPlusEnum.AlarmHistory, "AlarmHistory");
                                                        }

                                                        break;
                                                    }
                                            }
                                        }

                                        // This uses the same ActiveAlarms rule as
                                        // GatherOnlyAlarms.
                                        if (clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.IsCollectActiveAlarms == true
                                            && strHouseType != clsSvc_Collect.ElementType)
                                        {
                                            if (strHouseType == clsSvc_Collect.SuperguardType)
                                            {
                                                dicTableIds.Add((int)PlatinumPlusEnum.ActiveAlarms, "ActiveAlarms");  // Active Alarms
                                            }
                                            else if (strHouseType.StartsWith(clsSvc_Collect.PlatinumType))
                                            {
                                                dicTableIds.Add((int)PlatinumPlusEnum.ActiveAlarms, "ActiveAlarms"); // Active Alarms
                                            }
                                        }

                                        // Platinum houses with IsVFD get one feed-quality table,
                                        // fan speed, silo status and power meter tables.
                                        if(clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.IsVFD
                                                                && strHouseType.StartsWith(clsSvc_Collect.PlatinumType))
                                        {
                                            // The static bFlockToggle flips for each such house,
                                            // and its new value chooses the table. It starts
                                            // false, so the first house after process start gets
                                            // the summer table, the next the winter one, and so on
                                            // across houses and runs.
                                            if (bFlockToggle = !bFlockToggle)
                                                dicTableIds.Add((int)PlatinumPlusEnum.FeedQualityPercentageOfSummer_WorkTemperatures, "FDQ");
                                            else
                                                dicTableIds.Add((int)PlatinumPlusEnum.FeedQualityPercentageOfWinter_WorkTemperatures, "FDQ");

                                            dicTableIds.Add((int)PlatinumPlusEnum.VFDFanSpeed, "JalberaDriveFans");
                                            dicTableIds.Add((int)PlatinumPlusEnum.SilosStatus, "SSC");
                                            dicTableIds.Add((int)PlatinumPlusEnum.PowerMeterDataRecord, "PowerMeter");
                                        }

                                        // WebWeight is added for platinum houses when the saved
                                        // export types include xmlSydaNix.
                                        if(IsMtecInclude() && strHouseType.StartsWith(clsSvc_Collect.PlatinumType))
                                        {
                                            dicTableIds.Add((int)PlatinumPlusEnum.WebWeighTable, "WebWeight");
                                        }

                                        // A house number repeated in the selection keeps its first
                                        // table map.
                                        if (dicHouseCollectTypes.ContainsKey(nhouseNumber) == false)
                                        {
                                            dicHouseCollectTypes.Add(nhouseNumber, dicTableIds);

                                        }

                                        // Silo IDs are looked up by list position. A house whose
                                        // lookup fails gets null and is left out of the silo map.
                                        if (lstFeedCastHousesData.Count > 0)
                                        {
                                            Dictionary<int, int> dicHousesData = FillUpSiloArray(nhouseNumber, lstFeedCastHousesData);
                                            if (dicHousesData != null)
                                            {
                                                dicFeedCastHousesData.Add(nhouseNumber, dicHousesData);
                                            }
                                        }
                                    }
                                }

                                // Stores the new selection on the shared settings object before
                                // that object is passed to StartHistoryCollector with the engines
                                // and the silo map.
                                clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj.SelectedHistoryTablesByHouses = dicHouseCollectTypes;

                                res = collector.StartHistoryCollector(clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber, clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings.CollectDataObj, dicFeedCastHousesData);
                            }
                        }
                        catch (Exception ex)
                        {

                            LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_Collect.StartCollect");
                        }

                        return res;
                    }


            }


        }

        /// <summary>
        /// Maps silo slots 1 to 4 to the bin IDs of the FeedCast entry at position nHouseNumber -
        /// 1, not the entry whose HouseNumber matches. Example: house 3 reads lstHouses[2], and
        /// with BinID1 = 7 and the rest null it returns {1:7, 2:0, 3:0, 4:0}. It returns null for a
        /// house number below 1, one beyond the list, or a bin ID that Convert.ToInt32 cannot
        /// convert.
        /// </summary>
        private static Dictionary<int, int> FillUpSiloArray(int nHouseNumber, List<FeedCast> FeedCastHousesData)
        {
            Dictionary<int, int> dicHousesData = new Dictionary<int, int>();

            try
            {
                if (nHouseNumber < 1)
                {
                    LogManagerObj.AddFullLogDetailsModeInfoMassageToLog("House number not exist in feedcast list");
                    return null;
                }

                if (FeedCastHousesData[nHouseNumber - 1].BinID1 != null)
                {
                    dicHousesData.Add(1, Convert.ToInt32(FeedCastHousesData[nHouseNumber - 1].BinID1));
                }
                else
                {
                    dicHousesData.Add(1, 0);
                }

                if (FeedCastHousesData[nHouseNumber - 1].BinID2 != null)
                {
                    dicHousesData.Add(2, Convert.ToInt32(FeedCastHousesData[nHouseNumber - 1].BinID2));
                }
                else
                {
                    dicHousesData.Add(2, 0);
                }

                if (FeedCastHousesData[nHouseNumber - 1].BinID3 != null)
                {
                    dicHousesData.Add(3, Convert.ToInt32(FeedCastHousesData[nHouseNumber - 1].BinID3));
                }
                else
                {
                    dicHousesData.Add(3, 0);
                }

                if (FeedCastHousesData[nHouseNumber - 1].BinID4 != null)
                {
                    dicHousesData.Add(4, Convert.ToInt32(FeedCastHousesData[nHouseNumber - 1].BinID4));
                }
                else
                {
                    dicHousesData.Add(4, 0);
                }
            }
            catch (Exception ex)
            {
                LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_Collect.FillUpSiloArray");
                dicHousesData = null;
            }

            return dicHousesData;
        }
        /// <summary>
        /// Cancellation Collection
        /// </summary>
        public static bool CancelCollect()
        {
            // Returns StopHistoryCollector's result, or false when Init has not run or stopping
            // throws. IsRunning is not changed here; OnCollectProgress clears it on a Cancelled,
            // Completed or Failed notification.
            bool res = false;

            try
            {
                if (collector != null)
                {
                    res = collector.StopHistoryCollector();
                }
            }
            catch (Exception ex)
            {

                LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_Collect.CancelCollect");
            }

            return res;
        }




        /// <summary>
        /// Test connection to ftp server.
        /// </summary>
        /// <param name="prmSettingsObj"></param>
        /// <returns></returns>
        public static FTPConnectionResult TestFtpConnection(clsCollectSettings prmSettingsObj)
        {
            // Delegates to the collector. When Init has not run or the test throws, the newly
            // constructed FTPConnectionResult is returned unchanged.
            FTPConnectionResult res = new FTPConnectionResult();
            try
            {
                if (collector != null)
                {
                    res = collector.TestFtpConnection(prmSettingsObj);
                }
            }
            catch (Exception ex)
            {

                LogManagerObj.AddExceptionMessageToLog(ex, "clsSvc_Collect.TestFtpConnection");
            }

            return res;
        }





    }

    /// <summary>
    /// This is the shape of the "FeedCast" device entry that StartCollect deserializes;
    /// FillUpSiloArray reads lstHouses by position.
    /// </summary>
    public class RootFeedCast
    {
        public bool isOn { get; set; }
        public List<FeedCast> lstHouses { get; set; }
        public RootFeedCast() { }
    }

    /// <summary>
    /// Bin IDs are typed object so that JSON numbers and numeric strings both load. FillUpSiloArray
    /// converts them to int, with null becoming 0.
    /// </summary>
    public class FeedCast
    {
        public object BinID1 { get; set; }
        public object BinID2 { get; set; }
        public object BinID3 { get; set; }
        public object BinID4 { get; set; }
        public string houseName { get; set; }
        public string HouseNumber { get; set; }
    }



}
