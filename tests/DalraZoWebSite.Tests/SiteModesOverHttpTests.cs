using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Newtonsoft.Json.Linq;
using Npgsql;
using Xunit;

namespace DalraZoWebSite.Tests
{
    // Runs where the site's hosts (Debian's mono-fastcgi-server4 and nginx) are installed and the site's code is in its build.
    public sealed class FactWhenSiteRunsAttribute : FactAttribute
    {
        public FactWhenSiteRunsAttribute()
        {
            if (SiteModesOverHttpTests.FindTool("fastcgi-mono-server4") == null || SiteModesOverHttpTests.FindTool("nginx") == null)
                Skip = "fastcgi-mono-server4 or nginx is not installed";
            else if (Type.GetType("DalraZo.WebSite.Global, DalraZo.WebSite") == null)
                Skip = "the site's code (Global.asax.cs and the services) is not in DalraZo.WebSite.dll yet";
        }
    }

    // One site of the given mode from its start, under fastcgi-mono-server4 behind nginx on free local ports, its folders made here.
    public class SiteModesOverHttpTests : IDisposable
    {
        private readonly string _root = Path.Combine(Path.GetTempPath(), "dalrazohttp_" + Guid.NewGuid().ToString("N"));
        private Process _fastCgi;
        private Process _nginx;
        private string _nginxArgs;

        public static string FindTool(string prmName)
        {
            return new[] { "/usr/bin/", "/usr/sbin/", "/usr/local/bin/", "/usr/local/sbin/" }.Select(d => d + prmName).FirstOrDefault(File.Exists);
        }

        private static int freePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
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

        private static Process start(string prmFile, string prmArgs)
        {
            var info = new ProcessStartInfo(prmFile, prmArgs) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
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

        /// <summary>Lays the site as its start command does (README), with the mode's folders under this test's root; returns the services' URL.</summary>
        private string startSite(string prmModeConfig, string prmModeFolder, string prmConnectionString = null)
        {
            string source = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(source, "045_DalraZoWebSite"))) source = Path.GetDirectoryName(source.TrimEnd('/'));
            source = Path.Combine(source, "045_DalraZoWebSite");
            string site = Path.Combine(_root, "site");
            foreach (string folder in new[] { "bin", "GeneralResources" }) copyFolder(Path.Combine(source, "src", folder), Path.Combine(site, folder));
            Directory.CreateDirectory(Path.Combine(site, "Services"));
            foreach (string file in new[] { "Global.asax", "Web.config", "Services/AllServices.svc", "Services/InternalServices.svc" })
                File.Copy(Path.Combine(source, "src", file), Path.Combine(site, file));

            int webPort = freePort(), fastCgiPort = freePort();
            string modeConfig = File.ReadAllText(Path.Combine(source, "src", "RuntimeModes", prmModeConfig))
                .Replace("\\var\\lib\\dalrazo\\" + prmModeFolder + "\\", _root.Replace('/', '\\') + "\\")
                .Replace("http://127.0.0.1:8081/", "http://127.0.0.1:" + webPort + "/");
            if (prmConnectionString != null)
                modeConfig = modeConfig.Replace("Provider=Npgsql;Host=127.0.0.1;Port=5432;Database=farm;Username=farm;Password=farm", prmConnectionString);
            File.WriteAllText(Path.Combine(site, "RuntimeMode.config"), modeConfig);
            Directory.CreateDirectory(Path.Combine(_root, "ServiceActivator"));

            Directory.CreateDirectory(Path.Combine(_root, "nginx"));
            File.WriteAllText(Path.Combine(_root, "nginx", "nginx.conf"), File.ReadAllText(Path.Combine(source, "nginx-dalrazo.conf"))
                .Replace("127.0.0.1:8081;", "127.0.0.1:" + webPort + ";").Replace("127.0.0.1:9081;", "127.0.0.1:" + fastCgiPort + ";")
                .Replace("listen 127.0.0.1:8080;", "listen 127.0.0.1:" + freePort() + ";").Replace("listen 127.0.0.1:8082;", "listen 127.0.0.1:" + freePort() + ";"));
            _nginxArgs = $"-p {_root}/nginx -c {_root}/nginx/nginx.conf";
            _nginx = start(FindTool("nginx"), _nginxArgs + " -g \"daemon off;\"");
            _fastCgi = start(FindTool("fastcgi-mono-server4"), $"/applications=/:{site} /socket=tcp:127.0.0.1:{fastCgiPort}");
            return $"http://127.0.0.1:{webPort}/Services/AllServices.svc/";
        }

        /// <summary>The first call, made once the site answers: its start (Global.Application_Start, clsGlobals.Init) runs on it.</summary>
        private static JObject waitForJsGlobals(string prmServices)
        {
            for (int i = 0; i < 120; i++)
            {
                try { return post(prmServices + "JsGlobals_GetJsGlobals", "{}"); }
                catch (WebException) { Thread.Sleep(500); }
            }
            return null;
        }

        private static JObject login(string prmServices, string prmUsername, string prmPassword)
        {
            return post(prmServices + "Login", new JObject { ["prmUsername"] = prmUsername, ["prmPassword"] = prmPassword, ["prmIsNativeAppLogin"] = false }.ToString());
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
                _fastCgi.Kill();
                _fastCgi.WaitForExit(10000);
            }
            try { Directory.Delete(_root, true); } catch (IOException) { }
        }

        [FactWhenSiteRuns]
        public void WebMode_SignupLoginAndFailedLogin_OverHttp()
        {
            // the central site's own database on the PostgreSQL stand-in, laid anew
            string connectionString = Environment.GetEnvironmentVariable("FARM_WEBSITE_DB_CONNECTION")
                ?? "Provider=Npgsql;Host=127.0.0.1;Port=5432;Database=farm_website;Username=farm;Password=farm";
            string stubs = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(stubs, "stubs"))) stubs = Path.GetDirectoryName(stubs.TrimEnd('/'));
            using (var conn = new NpgsqlConnection(connectionString.Substring(connectionString.IndexOf(';') + 1)))
            {
                conn.Open();
                foreach (string file in new[] { "schema.sql", "webapp.sql" })
                    using (var cmd = new NpgsqlCommand(File.ReadAllText(Path.Combine(stubs, "stubs", "sqlserver-postgres", file)), conn))
                        cmd.ExecuteNonQuery();
            }

            string services = startSite("CentralWeb.config", "web", connectionString);
            JObject globals = waitForJsGlobals(services);
            Assert.NotNull(globals);
            Assert.Contains("ENGLISH", globals["reponseObj"]["Languages"].Select(l => (string)l["LanguageName"]));

            JObject signup = post(services + "Signup", new JObject { ["prmUserName"] = "Farmer", ["prmUserEmail"] = "farmer@example.com", ["prmPassword"] = "Secret-1" }.ToString());
            Assert.Equal("farmer@example.com", (string)signup["reponseObj"]["FarmUser"]["EmailAddress"]);

            JObject ok = login(services, "farmer@example.com", "Secret-1");
            Assert.Equal(0, (int)ok["reponseObj"]["ResultCode"]);
            Assert.False(string.IsNullOrEmpty((string)ok["reponseObj"]["FarmUser"]["UserToken"]));

            JObject failed = login(services, "farmer@example.com", "wrong");
            Assert.NotEqual(0, (int)failed["reponseObj"]["ResultCode"]);
            Assert.Equal(JTokenType.Null, failed["reponseObj"]["FarmUser"].Type);
        }

        [FactWhenSiteRuns]
        public void GatewayMode_StartsItsEngineAndSuspendsRepeatedFailedLogins_OverHttp()
        {
            string services = startSite("Gateway.config", "gateway");
            JObject globals = waitForJsGlobals(services);
            Assert.NotNull(globals);
            // InitGatewayMode ends by asking the engine for the serial line's baud rates
            Assert.Contains("9600", globals["reponseObj"]["Baudrates"].Select(b => (string)b));

            // an unknown user is refused, and after ten refusals within minutes suspended (clsFailedLoginAttemptManager)
            Assert.Equal(1, (int)login(services, "nobody", "wrong")["reponseObj"]["ResultCode"]);
            for (int i = 0; i < 9; i++) login(services, "nobody", "wrong");
            Assert.Equal(2, (int)login(services, "nobody", "wrong")["reponseObj"]["ResultCode"]);
        }
    }
}
