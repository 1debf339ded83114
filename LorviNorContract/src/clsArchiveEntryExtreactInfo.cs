/*
 * Carries one archive entry picked for extraction, the MD5 text of its content, the path it is
 * written to and the path recorded as changed.
 */
using System.IO.Compression;

namespace LorviNor.Contract
{
    public class clsArchiveEntryExtreactInfo
    {
        public ZipArchiveEntry ArchiveEntryToExtract { get; set; }
        public string ArchiveEntryFileHash { get; set; }
        public string TargetFilePath { get; set; }
        public string OriginalFilePath {get; set; }
    }
}
