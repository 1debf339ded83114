using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace DalraZo.TestCommbox.BL.Tests
{
    /// <summary>A web server on 127.0.0.1 for the tests: answers each request with what the test's handler returns, and keeps the requests.</summary>
    public sealed class LocalHttpServer : IDisposable
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly Func<string, string, string> handler;
        public readonly List<KeyValuePair<string, string>> Requests = new List<KeyValuePair<string, string>>();
        public string BaseUrl { get; private set; }

        /// <param name="prmHandler">(path, body) to the JSON answer</param>
        /// <param name="prmPort">the port, else a free one; a given port also answers as localhost</param>
        public LocalHttpServer(Func<string, string, string> prmHandler, int prmPort = 0)
        {
            handler = prmHandler;
            int port = prmPort;
            if (port == 0)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            BaseUrl = "http://127.0.0.1:" + port + "/";
            listener.Prefixes.Add(BaseUrl);
            if (prmPort != 0)
            {
                listener.Prefixes.Add("http://localhost:" + port + "/");
            }
            listener.Start();
            new Thread(serve) { IsBackground = true }.Start();
        }

        private void serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); } catch { return; }
                string body = new StreamReader(context.Request.InputStream).ReadToEnd();
                lock (Requests) { Requests.Add(new KeyValuePair<string, string>(context.Request.Url.PathAndQuery, body)); }
                byte[] answer = Encoding.UTF8.GetBytes(handler(context.Request.Url.AbsolutePath, body) ?? string.Empty);
                context.Response.ContentType = "application/json";
                context.Response.ContentLength64 = answer.Length;
                context.Response.OutputStream.Write(answer, 0, answer.Length);
                context.Response.Close();
            }
        }

        public void Dispose()
        {
            listener.Close();
        }
    }
}
