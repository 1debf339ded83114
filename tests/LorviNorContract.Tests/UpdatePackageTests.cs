using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using LorviNor.Contract;
using Newtonsoft.Json;
using Xunit;

namespace LorviNorContract.Tests
{
    public class UpdatePackageTests
    {
        private const string C_VersionInfo = "{\"Version\":\"1.50.8\",\"BuildNumber\":3,\"LorviNorWebAppVersion\":\"1.2.0\",\"MinUpgradeVersion\":\"1.40.0\",\"FirmwareVersions\":{\"PowerBoard\":\"2.1\",\"Unknown\":\"1.0\"}}";

        private static string newFolder()
        {
            var path = Path.Combine(Path.GetTempPath(), "upd_" + Path.GetRandomFileName());
            Directory.CreateDirectory(path);
            return path;
        }

        private static string buildPackage(string prmFolder, string prmVersionInfo, Dictionary<string, string> prmFiles)
        {
            var updFile = Path.Combine(prmFolder, "1.50.8_3.upd");
            using (var archive = ZipFile.Open(updFile, ZipArchiveMode.Create))
            {
                archive.CreateEntry("Upgrade/");
                foreach (var file in new Dictionary<string, string>(prmFiles) { { "Upgrade/VersionInfo.json", prmVersionInfo } })
                {
                    using (var writer = new StreamWriter(archive.CreateEntry(file.Key).Open()))
                    {
                        writer.Write(file.Value);
                    }
                }
            }
            return updFile;
        }

        [Fact]
        public void PackageIsBuiltCheckedAndOnlyItsChangedFilesExtracted()
        {
            var folder = newFolder();
            var updFile = buildPackage(folder, C_VersionInfo, new Dictionary<string, string>
            {
                { "Upgrade/WebApps/DalraZo.WebSite/same.txt", "unchanged" },
                { "Upgrade/WebApps/DalraZo.WebSite/changed.txt", "new text" },
                { "Upgrade/WebApps/DalraZo.WebSite/bin/added.txt", "added" },
                { "Upgrade/SystemServices/Firmware/PowerBoard/fw.bin", "firmware" }
            });

            clsMngStat_FileSystemHelpers.GenerateCheckSumForUpdFile(updFile);
            Dictionary<string, string> checksums;
            using (var archive = ZipFile.OpenRead(updFile))
            using (var reader = new StreamReader(archive.GetEntry("Upgrade/checksum.json").Open()))
            {
                checksums = JsonConvert.DeserializeObject<Dictionary<string, string>>(reader.ReadToEnd());
            }
            Assert.Equal(System.BitConverter.ToString(System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes("unchanged"))),
                checksums["upgrade/webapps/dalrazo.website/same.txt"]);

            var versionInfo = clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(updFile);
            Assert.Equal("1.50.8.3", versionInfo.FullVersion);
            Assert.Equal(new[] { "PowerBoard" }, versionInfo.FirmwareVersions.Keys.ToArray());

            var target = Path.Combine(folder, "DalraZo.WebSite");
            Directory.CreateDirectory(target);
            File.WriteAllText(Path.Combine(target, "same.txt"), "unchanged");
            File.WriteAllText(Path.Combine(target, "changed.txt"), "old text");
            var sameWritten = File.GetLastWriteTimeUtc(Path.Combine(target, "same.txt"));
            var targets = new Dictionary<string, clsTargetPathInfo>
            {
                { target, new clsTargetPathInfo { PartialTargetPath = "webapps/dalrazo.website", FullTargetPath = target } }
            };

            var toExtract = clsMngStat_FileSystemHelpers.GetListOfChangedFilesToExtract(updFile, targets);
            Assert.Equal(new[] { "added.txt", "changed.txt" }, toExtract[target.ToLower()].Select(e => e.ArchiveEntryToExtract.Name).OrderBy(n => n).ToArray());

            Assert.True(clsMngStat_FileSystemHelpers.ExtractFilesFromUpdArchive(updFile, targets));
            Assert.Equal("new text", File.ReadAllText(Path.Combine(target, "changed.txt")));
            Assert.Equal("added", File.ReadAllText(Path.Combine(target, "bin", "added.txt")));
            Assert.Equal(sameWritten, File.GetLastWriteTimeUtc(Path.Combine(target, "same.txt")));
            Assert.Contains(clsMngStat_FileSystemHelpers.GetFolderID(target), clsMngStat_FileSystemHelpers.HsChangedFilesAndFolders);
        }

        [Fact]
        public void PackageWithoutBuildNumberOrFirmwareFolderIsNotValid()
        {
            var folder = newFolder();
            var noBuild = buildPackage(folder, C_VersionInfo.Replace("\"BuildNumber\":3", "\"BuildNumber\":0"), new Dictionary<string, string>());
            Assert.Null(clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(noBuild));

            File.Delete(noBuild);
            var noFirmwareFolder = buildPackage(folder, C_VersionInfo, new Dictionary<string, string> { { "Upgrade/WebApps/a.txt", "a" } });
            var versionInfo = clsMngStat_FileSystemHelpers.GetValidLorviNorFileVersionInfo(noFirmwareFolder);
            Assert.Null(versionInfo.FirmwareVersions);
        }

        [Fact]
        public void EntryLeadingOutsideTheTargetIsSkipped()
        {
            var folder = newFolder();
            var updFile = buildPackage(folder, C_VersionInfo, new Dictionary<string, string> { { "Upgrade/WebApps/Site/../../evil.txt", "x" } });
            var target = Path.Combine(folder, "Site");
            var toExtract = clsMngStat_FileSystemHelpers.GetListOfChangedFilesToExtract(updFile,
                new Dictionary<string, clsTargetPathInfo> { { target, new clsTargetPathInfo { PartialTargetPath = "webapps/site", FullTargetPath = target } } });
            Assert.Empty(toExtract[target.ToLower()]);
        }
    }
}
