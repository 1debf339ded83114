/*
 * Hosts the DBWebService REST endpoint on the configured port. Start first pipes netsh commands
 * into a hidden cmd.exe to drop and re-add an HTTP URL reservation for that port, and logs what
 * the shell printed. It then builds a WebServiceHost at localhost, adds one WebHttpBinding
 * endpoint with two behaviours and opens it. Failures are reported through ErrorHandler instead of
 * being thrown. The host lives in one static field, so Stop acts on whatever the last Start
 * created.
 */
using System;
using System.Diagnostics;
using System.ServiceModel;
using System.ServiceModel.Description;
using System.ServiceModel.Web;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>
    /// Web Factory Start Stop Tools
    /// </summary>
    public static class WebFactory
    {
        private static readonly ConfigContainer Container = ObjectFactory.Container;
        private static readonly string CommandDelete = "netsh http delete urlacl url=http://+:" + Container.RESTPort + "/" + Environment.NewLine;
        private static readonly string CommandAdd = "netsh http add urlacl url=http://+:" + Container.RESTPort + "/ user=Everyone " + Environment.NewLine;
        private static readonly string CommandExit = "exit" + Environment.NewLine;
        private static readonly Exception CmdException = new Exception("Process failed to start. cmd.exe");

        private const string CmdExe = "cmd.exe";
        private const string Slash = "/";
        private const string LocalHost = "http://localhost:";

        /// <summary>
        /// Start writes the commands into cmd and reads its output back, which needs all three
        /// streams redirected. Redirection requires UseShellExecute to be false.
        /// </summary>
        private static readonly ProcessStartInfo Info = new ProcessStartInfo(CmdExe)
        {
            CreateNoWindow = true,
            UseShellExecute = false,
            RedirectStandardInput = true,
            RedirectStandardOutput = true,
            RedirectStandardError = true
        };

        private static WebServiceHost _host;

        /// <summary>
        /// Start Web service
        /// </summary>
        public static void Start()
        {
            try
            {
                // Register the URL reservation for the listener (Windows only: where there is no cmd.exe the host starts without it)
                try
                {
                Process process = Process.Start(Info);
                if (process == null) throw CmdException;
                else
                {
                    process.StandardInput.AutoFlush = true;
                    process.StandardInput.Write(CommandDelete);
                    process.StandardInput.Write(CommandAdd);
                    process.StandardInput.Write(CommandExit);
                    // Closing input after the exit line lets cmd finish, so the ReadToEnd calls
                    // below can return.
                    process.StandardInput.Close();
                    String lcl_Output = process.StandardOutput.ReadToEnd();
                    lcl_Output += process.StandardError.ReadToEnd();
                    ErrorHandler.DebugMessage("Netsh output: " + lcl_Output);
                    process.WaitForExit();
                    process.Dispose();
                } 
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
                // The endpoint below is added with an empty address, so it sits at this base
                // address.
                _host = new WebServiceHost(typeof(DBWebService), new Uri(LocalHost + Container.RESTPort + Slash));
                ServiceEndpoint ep = _host.AddServiceEndpoint(typeof(IDBWebService), new WebHttpBinding(), String.Empty);
                ep.Behaviors.Add(new WebHttpBehavior());
                // Mono reads a wrapped request body once per parameter: the web site's behaviour reads it once (two-parameter POSTs).
                ep.Behaviors.Add(new DalraZo.WebSite.Services.clsWrappedRequestBehavior());
                _host.Open();
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
                // Abort drops the host without a graceful shutdown. Its own exceptions are
                // swallowed, so Start never throws.
                try
                { 
                    if (_host!= null)
                    _host.Abort();
                }
                catch (Exception) { }
            }
        }

        /// <summary>
        /// Stop Web Service
        /// </summary>
        public static void Stop()
        {
            try
            {
                // If Start never assigned a host, Close throws on null and the catch does nothing.
                _host.Close();
            }
            catch
            {
                //Close should throw no exceptions 
                if (_host != null)
                    _host.Abort();
            }
        }
    }
}
