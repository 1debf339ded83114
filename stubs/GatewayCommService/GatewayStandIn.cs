// Stand-in for the gateway communication service (GWCM), a host program that is not in the repository.
// It serves the request folders that NETWrapper's WrapperClass writes to, from farm controllers that it keeps as files:
// controller C is connected when the folder {data}/C exists; its file F is {data}/C/F.bin and keeps what is written to it.
// A request "PARSER_CLIENT$MESSAGE_ID_{ticks}${type}${ctrl}${file}${offset}${size}" in {name}_InBox is answered with
// the data in {name}_OutBox and a mark in {name}_Complete, or with "{request}$ERR006" in {name}_Dumped when the controller is not connected.
// The controller's cache signatures (command 17) are worked out from its files: for each command below 17, a checksum of its files' bytes.
// RNMultiCommPortAdapter's requests ("RNBL$...") in the same folders are served by MultiPortRequests.
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;

namespace GatewayCommService
{
    public class GatewayStandIn : IDisposable
    {
        public const string ConfigFileName = "GWCM_config.xml";
        private const string Header = "PARSER_CLIENT$";
        private const int ErrNotConnected = 6;
        private const int FileAttributesSize = 16;
        private const int AnswerToCompleteMilliseconds = 250;
        private const uint CacheSignatureCommand = 17;

        private readonly string _dataFolder;
        private readonly string _inBox, _outBox, _complete, _dumped;
        private readonly object _sync = new object();
        private FileSystemWatcher _watcher;

        public GatewayStandIn(string gwcmFolder, string dataFolder)
        {
            _dataFolder = dataFolder;
            var config = XDocument.Load(Path.Combine(gwcmFolder, ConfigFileName));
            _inBox = config.Descendants("InboxDir").First().Value.Trim();
            var prefix = _inBox.Substring(0, _inBox.LastIndexOf("_InBox", StringComparison.Ordinal));
            _outBox = prefix + "_OutBox";
            _complete = prefix + "_Complete";
            _dumped = prefix + "_Dumped";
        }

        public void Start()
        {
            foreach (var folder in new[] { _dataFolder, _inBox, _outBox, _complete, _dumped, Path.Combine(Path.GetDirectoryName(_inBox), Path.GetFileName(_inBox).Replace("_InBox", "_Uncomplete")) })
                Directory.CreateDirectory(folder);
            _watcher = new FileSystemWatcher(_inBox);
            _watcher.Created += (s, e) => ThreadPool.QueueUserWorkItem(_ => Serve(e.FullPath));
            _watcher.EnableRaisingEvents = true;
            foreach (var file in Directory.GetFiles(_inBox)) Serve(file);
        }

        private void Serve(string path)
        {
            try
            {
                var name = Path.GetFileName(path);
                if (name.StartsWith(MultiPortRequests.Header, StringComparison.Ordinal) && name.EndsWith(".req", StringComparison.Ordinal))
                {
                    lock (_sync) MultiPortRequests.Serve(path, _dataFolder, _outBox, _complete, _dumped);
                    return;
                }
                if (!name.StartsWith(Header, StringComparison.Ordinal)) return;
                var signature = Path.GetFileNameWithoutExtension(name);
                var parts = signature.Split('$');
                string type = parts[2], controller = parts[3];
                uint fileId = uint.Parse(parts[4]), offset = uint.Parse(parts[5]);
                int size = int.Parse(parts[6]);

                lock (_sync)
                {
                    var controllerFolder = Path.Combine(_dataFolder, controller);
                    if (!Directory.Exists(controllerFolder))
                    {
                        File.WriteAllBytes(Path.Combine(_dumped, signature + "$ERR" + ErrNotConnected.ToString("000") + ".dumped"), new byte[0]);
                        File.Delete(path);
                        return;
                    }

                    var store = Path.Combine(controllerFolder, fileId + ".bin");
                    var stored = File.Exists(store) ? File.ReadAllBytes(store) : new byte[0];
                    byte[] answer;
                    switch (type)
                    {
                        case "SET":
                            var data = ReadWhole(path, size);
                            var updated = new byte[Math.Max(stored.Length, offset + data.Length)];
                            Buffer.BlockCopy(stored, 0, updated, 0, stored.Length);
                            Buffer.BlockCopy(data, 0, updated, (int)offset, data.Length);
                            File.WriteAllBytes(store, updated);
                            answer = new byte[0];
                            break;
                        case "ATTRIBUTE":
                            answer = new byte[FileAttributesSize];
                            Buffer.BlockCopy(BitConverter.GetBytes((uint)stored.Length), 0, answer, 0, 4);
                            break;
                        case "GET" when fileId >> 24 == CacheSignatureCommand:
                            answer = new byte[size];
                            for (var command = 0; command < CacheSignatureCommand && command * 2 + 1 < size; command++)
                            {
                                var files = Directory.GetFiles(controllerFolder, "*.bin").Where(f => uint.TryParse(Path.GetFileNameWithoutExtension(f), out var id) && id >> 24 == command);
                                var checksum = files.OrderBy(f => f).SelectMany(File.ReadAllBytes).Aggregate(0, (sum, b) => (sum * 31 + b) & 0xFFFF);
                                Buffer.BlockCopy(BitConverter.GetBytes((ushort)checksum), 0, answer, command * 2, 2);
                            }
                            break;
                        default: // GET, MDT, TYPE
                            answer = new byte[size];
                            if (offset < stored.Length)
                                Buffer.BlockCopy(stored, (int)offset, answer, 0, Math.Min(size, stored.Length - (int)offset));
                            break;
                    }
                    File.Delete(path);
                    File.WriteAllBytes(Path.Combine(_outBox, signature + ".resp"), answer);
                    // The answer is seen in the OutBox before the Complete mark, as from the real gateway over its slower line.
                    Thread.Sleep(AnswerToCompleteMilliseconds);
                    File.WriteAllBytes(Path.Combine(_complete, signature + ".complete"), new byte[0]);
                }
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("GatewayStandIn: " + path + ": " + e.Message);
            }
        }

        // The request's data may still be being copied in.
        private static byte[] ReadWhole(string path, int size)
        {
            for (var attempt = 0; ; attempt++)
            {
                try
                {
                    var data = File.ReadAllBytes(path);
                    if (data.Length >= size || attempt > 50) return data;
                }
                catch (IOException) when (attempt < 50) { }
                Thread.Sleep(20);
            }
        }

        public void Dispose()
        {
            if (_watcher != null) _watcher.Dispose();
        }
    }

    public static class Program
    {
        // GatewayCommService.exe [gwcm folder holding GWCM_config.xml] [controllers data folder]
        public static void Main(string[] args)
        {
            var gwcmFolder = args.Length > 0 ? args[0] : AppDomain.CurrentDomain.BaseDirectory;
            var dataFolder = args.Length > 1 ? args[1] : Path.Combine(gwcmFolder, "controllers");
            var config = Path.Combine(gwcmFolder, GatewayStandIn.ConfigFileName);
            if (!File.Exists(config))
            {
                Directory.CreateDirectory(gwcmFolder);
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, GatewayStandIn.ConfigFileName), config);
            }
            using (var gateway = new GatewayStandIn(gwcmFolder, dataFolder))
            {
                gateway.Start();
                Console.WriteLine("Gateway stand-in serving " + gwcmFolder + " from " + dataFolder);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
