using System;
using System.Data;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using DalraZo.Helpers;
using Xunit;

namespace DalraZoHelpers.Tests
{
    public class UrlTests
    {
        /// <summary>Serves /data.xml and /text.txt on 127.0.0.1; anything else is not found.</summary>
        private static string serve()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var prefix = string.Format("http://127.0.0.1:{0}/", port);
            var listener = new HttpListener();
            listener.Prefixes.Add(prefix);
            listener.Start();
            Task.Run(() =>
            {
                while (listener.IsListening)
                {
                    var context = listener.GetContext();
                    string body = null;
                    if (context.Request.Url.AbsolutePath == "/data.xml")
                        body = "<Farm><House><Number>1</Number><Name>North</Name></House><House><Number>2</Number><Name>South</Name></House></Farm>";
                    else if (context.Request.Url.AbsolutePath == "/text.txt")
                        body = "not xml at all";
                    context.Response.StatusCode = body == null ? 404 : 200;
                    var bytes = Encoding.UTF8.GetBytes(body ?? "");
                    if (context.Request.HttpMethod != "HEAD")
                        context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                }
            });
            return prefix;
        }

        [Fact]
        public void XmlAtAnUrlIsReadIntoADataSet()
        {
            var root = serve();
            string error;
            Assert.True(clsHelperMngStat_Url.CheckUrl(root + "data.xml", out error));

            var ds = clsHelperMngStat_Url.GetDataFromUrl(root + "data.xml");
            Assert.Equal(new object[] { "1", "South" }, new object[] { ds.Tables["House"].Rows[0]["Number"], ds.Tables["House"].Rows[1]["Name"] });
            Assert.Equal("not xml at all", clsHelperMngStat_Url.GetUrlContentStr(root + "text.txt"));
        }

        [Fact]
        public void MissingEmptyOrNonXmlUrlsAreRefused()
        {
            var root = serve();
            string error;
            DataSet ds;
            Assert.False(clsHelperMngStat_Url.CheckUrl(root + "missing", out error));
            Assert.False(clsHelperMngStat_Url.CheckUrl("", out error));
            Assert.Equal("the url should not be not empty.", error);
            Assert.False(clsHelperMngStat_Url.TryGetDataFromUrl(root + "text.txt", out ds, out error));
            Assert.Contains("XML", error);
        }
    }
}
