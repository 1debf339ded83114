/*
 * Holds a gateway's collector settings. It extends CollectorSettings with flags for which data to
 * collect, timing stamps and license fields. The file also holds small data types for FTP export
 * configuration, collector state replies and timestamped log lines. The settings constructor runs
 * CheckDefaults, so the inherited lists start empty rather than null.
 */
using SelleTor.Model;
using System;
using System.Collections.Generic;

namespace DalraZo.Core.Collect
{
    public class clsCollectSettings : SelleTor.Model.CollectorSettings
    {
        public bool IsActiveAlarm { get; set; }
        public bool IsVFD { get; set; }
        public bool IsCollectActiveAlarms { get; set; }
        public bool IsFDQ { get; set; }
        public bool IsHeaters { get; set; }
        public int? IntervalInMin { get; set; }
        public DateTime LastCollectDT { get; set; }
        public DateTime LastTaskCollectDT { get; set; }
        public DateTime LastStartDT { get; set; }
        /// <summary>
        /// Neither CheckDefaults nor the constructor sets it, so it stays null until assigned.
        /// </summary>
        public Dictionary<int, string> DicLastCollectFiles { get; set; }

        public bool IsLicenseActive { get; set; }
        public string LicenseExpiredDT { get; set; }
        public string LicenseKey { get; set; }
        public bool IsPreventWebConnectivityViaCellularModem { get; set; }

        public void CheckDefaults()
        {
            // Replaces only null lists and keeps existing contents, so it can be called again
            // after the object has been filled, for example from stored data.
            if (DeliveryTypes == null)
            {
                DeliveryTypes = new List<DeliveryTypeEnum>();
            }

            if (ExportTypes == null)
            {
                ExportTypes = new List<ExportTypeEnum>();
            }

            if (SelectedHousesForMainScreenCollection == null)
            {
                SelectedHousesForMainScreenCollection = new List<int>();
            }
        }

        public clsCollectSettings()
        {
            CheckDefaults();
        }
    }

    public class clsExportConfigToFtpDataUploader
    {
        public string FtpHostAddress { get; set; }
        public int FtpPortNumber { get; set; }
        public string FtpTargetFolder { get; set; }
        public string LocalFolderForSavedFile { get; set; }
        public string FtpUserName { get; set; }
        public string FtpPassword { get; set; }
        public FtpType FtpType { get; set; }
    }

    public class clsCollectStateResponse
    {
        public CollectorNotificationEventArgs Event { get; set; }
        public List<clsDataCollectLogRecord> QueLogRecords { get; set; }
    }

    public class clsDataCollectLogRecord
    {
        public DateTime Timestamp { get; set; }
        
        public string Message { get; set; }

        public clsDataCollectLogRecord()
        {
            // Stamps local time at construction. The message overload chains here first, so
            // records built with either constructor get a timestamp.
            Timestamp = DateTime.Now;
        }

        /// <param name="prmMessage"></param>
        public clsDataCollectLogRecord(string prmMessage) 
            : this()
        {
            Message = prmMessage;
        }
    }
}
