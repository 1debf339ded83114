using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Newtonsoft.Json.Linq;
using Xunit;

namespace LorviNorWebSite.Tests
{
    // The updater site from its start, under fastcgi-mono-server4 behind nginx on free local ports, on folders made here.
    public class SiteOverHttpTests : IDisposable
    {
        private readonly string _root = Path.Combine(Path.GetTempPath(), "lorvinorhttp_" + Guid.NewGuid().ToString("N"));
        private Process _fastCgi;
        private Process _nginx;
        private string _nginxArgs;

        public static string FindTool(string prmName)
        {
            return new[] { "/usr/bin/", "/usr/sbin/", "/usr/local/bin/", "/usr/local/sbin/" }.Select(d => d + prmName).FirstOrDefault(File.Exists);
        }

        private void write(string prmPath, string prmText)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(_root, prmPath)));
            File.WriteAllText(Path.Combine(_root, prmPath), prmText);
        }

        private static void copyFolder(string prmFrom, string prmTo)
        {
            foreach (string file in Directory.GetFiles(prmFrom, "*", SearchOption.AllDirectories))
            {
                string target = Path.Combine(prmTo, file.Substring(prmFrom.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                File.Copy(file, target, true);
            }
        }

        private static Process start(string prmFile, string prmArgs, Action<ProcessStartInfo> prmEnv = null)
        {
            var info = new ProcessStartInfo(prmFile, prmArgs) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            prmEnv?.Invoke(info);
            Process p = Process.Start(info);
            p.OutputDataReceived += (s, e) => { };
            p.ErrorDataReceived += (s, e) => { };
            p.BeginOutputReadLine();
            p.BeginErrorReadLine();
            return p;
        }

        private static JObject post(string prmUrl, string prmJson)
        {
            using (var client = new WebClient())
            {
                client.Headers[HttpRequestHeader.ContentType] = "application/json";
                return JObject.Parse(client.UploadString(prmUrl, prmJson));
            }
        }

        public void Dispose()
        {
            if (_nginx != null)
            {
                Process.Start(FindTool("nginx"), _nginxArgs + " -s stop").WaitForExit(10000);
                if (!_nginx.WaitForExit(10000)) _nginx.Kill();
            }
            if (_fastCgi != null && !_fastCgi.HasExited)
            {
                try { _fastCgi.Kill(); } catch (System.ComponentModel.Win32Exception) { } catch (InvalidOperationException) { } // it ended by itself meanwhile
                _fastCgi.WaitForExit(10000);
            }
            try { Directory.Delete(_root, true); } catch (IOException) { }
        }

        [Fact]
        public void StatusUpgradeAndProgress_OverHttp()
        {
            // the site as shipped, with its data folders pointed here
            string source = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(source, "LorviNorWebSite"))) source = Path.GetDirectoryName(source.TrimEnd('/'));
            source = Path.Combine(source, "LorviNorWebSite");
            string site = Path.Combine(_root, "site");
            foreach (string folder in new[] { "bin", "GeneralResources" }) copyFolder(Path.Combine(source, "src", folder), Path.Combine(site, folder));
            File.Copy(Path.Combine(source, "src", "Global.asax"), Path.Combine(site, "Global.asax"));
            write("site/Services/AllServices.svc", File.ReadAllText(Path.Combine(source, "src", "Services", "AllServices.svc")));
            write("site/Web.config", File.ReadAllText(Path.Combine(source, "src", "Web.config")).Replace("\\var\\lib\\lorvinor\\", _root.Replace('/', '\\') + "\\"));
            write("Prod/WebApps/DalraZo.WebSite/index.html", "old site");
            Process.Start("sh", $"{Path.Combine(source, "lay-lorvinor.sh")} {_root}").WaitForExit();

            // an update package in LorviNorContract's .upd form
            string package = Path.Combine(_root, "LorviNor_Version_1_50_8_2.upd");
            using (ZipArchive zip = ZipFile.Open(package, ZipArchiveMode.Create))
            {
                foreach (var entry in new[] { new[] { "VersionInfo.json", "{\"Version\":\"1.50.8\",\"BuildNumber\":2,\"MinUpgradeVersion\":\"1.0.0\",\"LorviNorWebAppVersion\":\"1.0.0\"}" }, new[] { "Files/WebApps/DalraZo.WebSite/index.html", "new site" } })
                {
                    using (StreamWriter w = new StreamWriter(zip.CreateEntry("LorviNor_Version_1_50_8_2/" + entry[0]).Open())) { w.Write(entry[1]); }
                }
            }

            int webPort = SelleTor.Tests.LocalFtpServer.FreePort(), fastCgiPort = SelleTor.Tests.LocalFtpServer.FreePort();
            write("nginx/nginx.conf", File.ReadAllText(Path.Combine(source, "nginx-lorvinor.conf")).Replace("127.0.0.1:8090", "127.0.0.1:" + webPort).Replace("127.0.0.1:9090", "127.0.0.1:" + fastCgiPort));
            _nginxArgs = $"-p {_root}/nginx -c {_root}/nginx/nginx.conf";
            _nginx = start(FindTool("nginx"), _nginxArgs + " -g \"daemon off;\"");
            _fastCgi = start(FindTool("fastcgi-mono-server4"), $"/applications=/:{site} /socket=tcp:127.0.0.1:{fastCgiPort}", info =>
            {
                info.EnvironmentVariables["MONO_IOMAP"] = "all";
                info.EnvironmentVariables["IIS_APPLICATIONHOST_CONFIG"] = Path.Combine(_root, "applicationHost.xml");
            });
            string services = $"http://127.0.0.1:{webPort}/Services/AllServices.svc/";

            JObject info0 = null;
            for (int i = 0; i < 120 && info0 == null; i++)
            {
                try { info0 = post(services + "LorviNor_GetLorviNorInfo", "{}"); }
                catch (WebException) { Thread.Sleep(500); }
            }
            Assert.NotNull(info0);
            Assert.Equal("1.50.5", (string)info0["reponseObj"]["CurrentVersion"]);

            var request = new JObject
            {
                ["prmSelectedUpgrade"] = new JObject { ["Version"] = "1.50.8", ["BuildNumber"] = 2, ["FullVersionNumber"] = "1.50.8.2", ["FullFilePath"] = package },
                ["prmIsRollBack"] = false,
                ["prmIsFirmwareUpdate"] = false,
            };
            Assert.Equal(0, (int)post(services + "LorviNor_StartLorviNor", request.ToString())["ErrorObj"]["ErrorCode"]);
            JObject progress = null;
            for (int i = 0; i < 120 && (progress == null || !(bool)progress["IsUpgradeCompleted"]); i++)
            {
                Thread.Sleep(250);
                progress = (JObject)post(services + "LorviNor_GetCurrentLorviNorProgress", "{}")["reponseObj"];
            }

            Assert.False((bool)progress["IsCriticalError"]);
            Assert.Contains("Upgrade success", progress["LstUserLogLines"].Select(l => (string)l["Message"]));
            Assert.Equal("new site", File.ReadAllText(Path.Combine(_root, "Prod/WebApps/DalraZo.WebSite/index.html")));
            Assert.Equal("1.50.8", (string)post(services + "LorviNor_GetLorviNorInfo", "{}")["reponseObj"]["CurrentVersion"]);

            // the page's globals carry the main site, the product, the versions and the upgrade's progress
            JObject globals = (JObject)post(services + "JsGlobals_GetJsGlobals", "{}")["reponseObj"];
            Assert.Empty(new[] { "MainAppUrl", "ProductType", "AppVersion", "LorviNorVersion", "LorviNorInfo", "CurrentLorviNorProgressObj" }.Except(globals.Properties().Select(p => p.Name)));
            Assert.Equal("http://127.0.0.1:8080/Main.html", (string)globals["MainAppUrl"]);
            Assert.Equal("1.50.8", (string)globals["LorviNorInfo"]["CurrentVersion"]);
            Assert.True((bool)globals["CurrentLorviNorProgressObj"]["IsUpgradeCompleted"]);
        }
    }
}
