using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SelleTor.Tests
{
    /// <summary>Debian's pyftpdlib (python3-pyftpdlib) on 127.0.0.1, serving a fresh folder to one user with write rights.</summary>
    public sealed class LocalFtpServer : IDisposable
    {
        public const string User = "collector";
        public const string Password = "collector-pw";
        private readonly Process _process;

        public LocalFtpServer()
        {
            Root = Path.Combine(Path.GetTempPath(), "selletor-ftp-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(Root, "upload"));
            Port = FreePort();
            _process = Process.Start(new ProcessStartInfo("/usr/bin/python3",
                $"-m pyftpdlib -i 127.0.0.1 -p {Port} -d {Root} -w -u {User} -P {Password}")
            {
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardOutput = true
            });
            _process.ErrorDataReceived += (s, e) => { };
            _process.BeginErrorReadLine();
            _process.BeginOutputReadLine();
            for (int i = 0; i < 100; i++)
            {
                try
                {
                    using (new TcpClient("127.0.0.1", Port)) return;
                }
                catch (SocketException)
                {
                    if (_process.HasExited) break;
                    Thread.Sleep(100);
                }
            }
            throw new InvalidOperationException("pyftpdlib did not start (is python3-pyftpdlib installed?)");
        }

        public string Root { get; }
        public int Port { get; }
        public string UploadFolder => Path.Combine(Root, "upload");

        private static readonly Random _portPicker = new Random();
        private static readonly System.Collections.Generic.HashSet<int> _portsGiven = new System.Collections.Generic.HashSet<int>();

        /// <summary>A port below the ephemeral range, given once: an outgoing connection can't take it before its server binds it.</summary>
        public static int FreePort()
        {
            lock (_portsGiven)
            {
                while (true)
                {
                    int port = _portPicker.Next(20000, 32000);
                    if (!_portsGiven.Add(port)) continue;
                    var listener = new TcpListener(IPAddress.Loopback, port);
                    try { listener.Start(); } catch (SocketException) { continue; }
                    listener.Stop();
                    return port;
                }
            }
        }

        public void Dispose()
        {
            try { if (!_process.HasExited) _process.Kill(); } catch (InvalidOperationException) { } catch (System.ComponentModel.Win32Exception) { } // it ended by itself meanwhile
            _process.Dispose();
            try { Directory.Delete(Root, true); } catch (IOException) { }
        }
    }
}
