/*
 * Loads metadata XML documents from one of two configured folders and keeps, in shared static
 * state, the document that is currently active. Load must run first: it stores the log and config,
 * reads the default and virtual-table documents, then reads each versioned file into a dictionary.
 * ChooseMetaFile reduces a controller ID, looks up its version, and sets Data to the
 * type-and-version document, else the type-only document, else the default. GeteControllerTypebyID
 * maps an ID to a type through a public dictionary that this code only reads.
 */
namespace CFControllerRequestBL
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;

    using CFControllerRequestBL.Class.General;

    using CommunicatorIICommon;
    using log4net;

    public static class MetaData
    {
        private const string MetaDataXml = "MetaData.xml";
        private const string VirtualDataXml = "VirtualTableMetaData.xml";
        /// <summary>
        /// Files such as "_TABC_V2_.xml" match; splitting on the head and tail markers leaves
        /// "ABC_V2", the key that ChooseMetaFile builds as type, "_V", version.
        /// </summary>
        private static readonly string VersionedSearchPattern = "_T*_.xml";

        private const string VersionedHead = "_T";
        private const string VersionedTail = "_.xml";

        public static XDocument DefaultData { get; private set; }
        public static XDocument Data { get; private set; }
        public static XDocument VirtualData { get; private set; }
        public static Dictionary<string, XDocument> VersionedMetaData { get; } = new Dictionary<string, XDocument>();
        public static Dictionary<string, string> ControllerIDToControllerType { get; set; } = new Dictionary<string, string>();
        public static Dictionary<string, string> ControllerIDToControllerVersion { get; set; } = new Dictionary<string, string>();

        private static ILog _log;
        private static ConfigContainer _container;

        private static void ReadVersionedData()
        {
            FileInfo[] files;
            string searchDir = string.Empty;
            try
            {
                // Only MetaData.xml is checked here, while ReadDefaultData requires both files, so
                // the two readers can pick different folders.
                if (File.Exists(Path.Combine(_container.ParserMDTFolderName, MetaDataXml)))
                {
                    searchDir = _container.ParserMDTFolderName;
                }
                else
                {
                    searchDir = _container.MdtFolder;
                }
                var info = new DirectoryInfo(searchDir);
                files = info.GetFiles(VersionedSearchPattern);
            }
            catch (Exception ex)
            {
                _log.Error("MetaData.ReadVersionedData", ex);
                return;
            }
            foreach (var file in files)
            {
                try
                {
                    // A name with another "_T" inside, or nothing between the markers, does not
                    // give exactly one piece and is rejected below.
                    var nameItems = file.Name.Split(new[] { VersionedHead, VersionedTail }, StringSplitOptions.RemoveEmptyEntries);
                    var versionsSection = nameItems.FirstOrDefault();
                    if (nameItems.Count() != 1)
                    {
                        _log.Error("MetaData.ReadVersionedData Illegal file name " + file.Name);
                        continue;
                    }
                    _log.Debug(" ******** Insert into VersionMetaData in key " + versionsSection);
                    // Assigning through the indexer overwrites an earlier document with the same
                    // key instead of throwing.
                    VersionedMetaData[versionsSection] = XDocument.Load(file.FullName);
                }
                catch (Exception ex)
                {
                    _log.Error("MetaData.ReadVersionedData", ex);
                }
            }
        }

        private static void ReadDefaultData()
        {
            string metafile = Path.Combine(_container.ParserMDTFolderName, MetaDataXml);
            string virtafile = Path.Combine(_container.ParserMDTFolderName, VirtualDataXml);
            // Both files must exist in the same folder; the parser folder wins, MdtFolder is the
            // fallback, and if neither has both, Load fails before any versioned file is read.
            if (!File.Exists(metafile) || !File.Exists(virtafile))
            {
                metafile = Path.Combine(_container.MdtFolder, MetaDataXml);
                virtafile = Path.Combine(_container.MdtFolder, VirtualDataXml);
                if (!File.Exists(metafile) || !File.Exists(virtafile))
                {
                    throw new Exception("MetaData.Load failed");
                }
            }
            _log.Debug("Metadata file1 " + metafile);
            _log.Debug("Metadata file2 " + virtafile);
            DefaultData = XDocument.Load(metafile);
            // Data stays the default document until ChooseMetaFile selects another one.
            Data = DefaultData;
            VirtualData = XDocument.Load(virtafile);
        }

        /// <summary>
        /// Calling Load again re-reads every file, but versioned entries are only added or
        /// overwritten, never cleared.
        /// </summary>
        public static void Load(ILog log, ConfigContainer container)
        {
            _log = log;
            _container = container;
            ReadDefaultData();
            ReadVersionedData();
        }

        /// <summary>
        /// A null or empty ControllerID leaves Data unchanged.
        /// </summary>
        public static void ChooseMetaFile(string ControllerType, string ControllerID)
        {
            if (!string.IsNullOrEmpty(ControllerID))
            {
                if (ControllerID.Contains('.'))
                {
                    try
                    {
                        // A dotted ID keeps only the part before the first dot, so "12.5" becomes
                        // "12"; a leading dot leaves the ID as it was.
                        int pInd = ControllerID.IndexOf('.');
                        if (pInd > 0)
                        {
                            ControllerID = ControllerID.Substring(0, pInd);
                        }
                    }
                    catch(Exception)
                    {
                        ControllerID = string.Empty;
                    }
                }
                else
                {
                    UInt32 ID;
                    // A numeric ID of 256 or more is replaced by its second byte: 3077 (0x0C05)
                    // gives "12". Smaller or non-numeric IDs are kept as they are.
                    if (UInt32.TryParse(ControllerID, out ID) && ID >= 256)
                    {
                        UInt32 ID1 = ID & 0xFF;
                        UInt32 ID2 = (ID & 0xFF00) >> 8;
                        ControllerID = Convert.ToString(ID2);
                    }
                }
                var versionedMetaDataKey = string.Empty;

                // An ID with no entry in the version map throws, and that is swallowed, so the key
                // stays empty and the type-only lookup below decides.
                try
                {
                    // For example, type "ABC" with version "2" gives the key "ABC_V2".
                    versionedMetaDataKey = ControllerType + "_V" + ControllerIDToControllerVersion[ControllerID];
                }
                catch (Exception)
                { }
                if (VersionedMetaData.ContainsKey(versionedMetaDataKey) == true)
                {
                    Data = VersionedMetaData[versionedMetaDataKey];
                    _log.Debug("Controller type and version accepted " + versionedMetaDataKey);
                }
                else
                {
                    // The type-only document comes from a file named like "_TABC_.xml".
                    if (VersionedMetaData.ContainsKey(ControllerType) == true)
                    {
                        Data = VersionedMetaData[ControllerType];
                        _log.Debug("Controller type accepted " + ControllerType);
                    }
                    else
                    {
                        _log.Debug("Error finding controller type use default");
                        Data = DefaultData;
                    }
                }
            }
        }
        //GetControllerTypeFromControllerID
        public static string GeteControllerTypebyID(string ControllerID)
        {
            string ControllerType = string.Empty;
            if (string.IsNullOrEmpty(ControllerID)) return ControllerType;
            if (ControllerID.Contains('.'))
            {
                try
                {
                    ControllerID = ClsGeneral.BuildControllerID(ControllerID);
                }
                catch(Exception)
                {
                    // If the conversion throws, the ID becomes empty, so the lookup below misses
                    // and an empty type is returned.
                    ControllerID = string.Empty;
                }
            }
            if (ControllerIDToControllerType.ContainsKey(ControllerID) == true)
            {
                ControllerType = ControllerIDToControllerType[ControllerID];
                _log.Debug("GetControllerTypebyID for controller " + ControllerID + " found controllerType " + ControllerIDToControllerType[ControllerID]);
            }
            else
            {
                _log.Debug("In function GeteControllerTypebyID error finding the controllerID.  Have no specific type ");
            }
            return (ControllerType);
        }
    }
}
