using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using SelleTor.Exporters;
using SelleTor.Model;
using SelleTor.Uploaders;
using Xunit;

namespace SelleTor.Tests
{
    public class UploadTests : IClassFixture<LocalFtpServer>
    {
        private readonly LocalFtpServer _ftp;

        public UploadTests(LocalFtpServer ftp)
        {
            _ftp = ftp;
        }

        private CollectorSettings Settings(string localFolder, int? port = null, string password = LocalFtpServer.Password) => new CollectorSettings
        {
            FtpHostAddress = "127.0.0.1",
            FtpPortNumber = port ?? _ftp.Port,
            FtpTargetFolder = "upload",
            FtpUserName = LocalFtpServer.User,
            FtpPassword = password,
            LocalFolderForSavedFile = localFolder
        };

        [Fact]
        public void ExportedFileIsUploadedAndRemovedLocally()
        {
            string folder = TestData.NewFolder();
            string file = new MainScreenTextExporter().Export(TestData.Params(folder, house: 5));
            string content = File.ReadAllText(file);

            FTPConnectionResult result = new FtpUploader().UploadFile(Settings(folder), file, false);

            Assert.True(result.Success, result.ExceptionMessage);
            Assert.Equal(content, File.ReadAllText(Path.Combine(_ftp.UploadFolder, Path.GetFileName(file))));
            Assert.False(File.Exists(file));
        }

        [Fact]
        public void FailedUploadKeepsTheFileUntilTheNextUploadResendsTheJsonBacklog()
        {
            string folder = TestData.NewFolder();
            string pendingJson = Path.Combine(folder, "pending-" + Guid.NewGuid().ToString("N") + ".json");
            File.WriteAllText(pendingJson, "{\"XMLExport\":{}}");
            string pendingText = Path.Combine(folder, "pending.txt");
            File.WriteAllText(pendingText, "[HEADER]");

            FTPConnectionResult failed = new FtpUploader().UploadFile(Settings(folder, LocalFtpServer.FreePort()), pendingJson, false);

            Assert.False(failed.Success);
            Assert.Equal(FTPErrorTypeEnum.WebException, failed.ErrorType);
            Assert.True(File.Exists(pendingJson));

            string next = new MainScreenTextExporter().Export(TestData.Params(folder, house: 6));
            Assert.True(new FtpUploader().UploadFile(Settings(folder), next, false).Success);

            string resent = Path.Combine(_ftp.UploadFolder, Path.GetFileName(pendingJson));
            var watch = Stopwatch.StartNew();
            while ((!File.Exists(resent) || Directory.GetFiles(folder).Length > 0) && watch.Elapsed < TimeSpan.FromSeconds(20))
            {
                Thread.Sleep(100);
            }
            Assert.Equal("{\"XMLExport\":{}}", File.ReadAllText(resent));
            Assert.False(File.Exists(Path.Combine(_ftp.UploadFolder, "pending.txt")));
            Assert.Empty(Directory.GetFiles(folder));
        }

        [Fact]
        public void TheNextExportWrittenAfterAnUploadIsLeftForItsOwnUpload()
        {
            string folder = TestData.NewFolder();
            File.WriteAllText(Path.Combine(folder, "pending-" + Guid.NewGuid().ToString("N") + ".json"), "{\"XMLExport\":{}}");
            string leftOver = Path.Combine(folder, "pending.txt");
            File.WriteAllText(leftOver, "[HEADER]");
            Assert.True(new FtpUploader().UploadFile(Settings(folder), new MainScreenTextExporter().Export(TestData.Params(folder, house: 7)), false).Success);
            string next = new XMLExporterSydaNix().Export(TestData.Params(folder, house: 7));

            // the clean-up's last step removes the files left from before the upload
            var watch = Stopwatch.StartNew();
            while (File.Exists(leftOver) && watch.Elapsed < TimeSpan.FromSeconds(20))
            {
                Thread.Sleep(100);
            }
            Assert.False(File.Exists(leftOver));
            Assert.True(File.Exists(next));
        }

        [Fact]
        public void ConnectionTestUploadsAndDeletesATestFile()
        {
            var before = Directory.GetFiles(_ftp.UploadFolder, "*.txt").Length;

            FTPConnectionResult ok = new FtpUploader().TestConnection(Settings(TestData.NewFolder()));
            FTPConnectionResult refused = new FtpUploader().TestConnection(Settings(TestData.NewFolder(), password: "wrong"));

            Assert.True(ok.Success, ok.ExceptionMessage);
            Assert.Equal(before, Directory.GetFiles(_ftp.UploadFolder, "*.txt").Length);
            Assert.False(refused.Success);
            Assert.Equal(FTPErrorTypeEnum.WebException, refused.ErrorType);
        }

        [Fact]
        public void SftpToAHostWithoutServerFailsAsExceptionAndKeepsTheFile()
        {
            string folder = TestData.NewFolder();
            string file = new MainScreenTextExporter().Export(TestData.Params(folder, house: 8));
            int port = LocalFtpServer.FreePort();
            FTPConnectionResult result = new SftpUploader().TestConnection(Settings(folder, port));
            FTPConnectionResult upload = new SftpUploader().UploadFile(Settings(folder, port), file, false);

            Assert.False(result.Success);
            Assert.Equal(FTPErrorTypeEnum.Exception, result.ErrorType);
            Assert.False(upload.Success);
            Assert.True(File.Exists(file));
        }

        [Fact]
        public void SftpRefusesAHostWhoseKeyNoSettingLists()
        {
            // Debian's paramiko (python3-paramiko) on 127.0.0.1: an SSH server with a fresh key, which no appSettings "SftpHostKeyFingerprints" lists
            int port = LocalFtpServer.FreePort();
            string script = Path.Combine(TestData.NewFolder(), "sshd.py");
            File.WriteAllText(script, "import socket, paramiko\nkey = paramiko.RSAKey.generate(2048)\ns = socket.socket()\ns.bind(('127.0.0.1', " + port + "))\ns.listen(5)\nwhile True:\n"
                + "    t = paramiko.Transport(s.accept()[0])\n    t.add_server_key(key)\n    try: t.start_server(server=paramiko.ServerInterface())\n    except Exception: pass\n");
            using (Process sshd = Process.Start(new ProcessStartInfo("/usr/bin/python3", script) { UseShellExecute = false }))
            {
                try
                {
                    for (int i = 0; i < 100 && !sshd.HasExited; i++)
                    {
                        try { using (new System.Net.Sockets.TcpClient("127.0.0.1", port)) break; }
                        catch (System.Net.Sockets.SocketException) { Thread.Sleep(100); }
                    }
                    FTPConnectionResult result = new SftpUploader().TestConnection(Settings(TestData.NewFolder(), port));

                    Assert.False(result.Success);
                    Assert.Equal("Key exchange negotiation failed.", result.ExceptionMessage);
                }
                finally
                {
                    if (!sshd.HasExited) sshd.Kill();
                }
            }
        }
    }
}
