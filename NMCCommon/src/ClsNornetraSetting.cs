/*
 * A serializable holder of string settings that pairs a file path and metadata version taken from
 * settings with those taken from a request.
 */
using System;

namespace NMCCommon
{
    [Serializable()]
    public class ClsNornetraSetting
    {
        public string MetaDataPath { get; set; }
        public string LogOptions { get; set; }
        public string NornetraFilePathFromSetting { get; set; }
        public string MetaDataFileVersionFromSetting { get; set; }
        public string MetaDataFilePathFromRequest { get; set; }
        public string MetaDataFileVersionFromRequest { get; set; }
    }
}
