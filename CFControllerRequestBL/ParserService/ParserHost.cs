using System;
using System.Collections.Concurrent;
using System.IO;
using System.Threading;
using System.Xml.Linq;
using CFControllerRequestBL;
using CFControllerRequestBL.NornetraClass;
using CommunicatorIICommon;
using log4net;
using NET_Wrapper.Embedded;

namespace ParserService
{
    /// <summary>
    /// Serves the parser folder: each request in its InBox goes to NornetraRequest.SendRequest; a successful response is
    /// written to OutBox and Complete, any other to Dumped (its Result says the GwResult).
    /// </summary>
    public class ParserHost : IDisposable
    {
        public const string AppType = "Parser";
        private const int ReadAttempts = 20;
        private const int ReadRetryMilliseconds = 50;
        private readonly ILog _logger = LogManager.GetLogger(typeof(ParserHost));
        private readonly BlockingCollection<string> _requests = new BlockingCollection<string>();
        private readonly FolderGroup _folder;
        private FileExtensions.FileWatcher _watcher;
        private Thread _worker;

        public ParserHost(ConfigContainer container)
        {
            WrapperClass.Init(_logger, container, AppType);
            MetaData.Load(_logger, container);
            _folder = container.ParserFolder;
            _folder.CreateAll();
        }

        public void Start()
        {
            _worker = new Thread(Work) { IsBackground = true, Name = "Parser" };
            _worker.Start();
            _watcher = new FileExtensions.FileWatcher((sender, e) => _requests.Add(e.FullPath), _folder.InBox);
            foreach (var file in Directory.GetFiles(_folder.InBox)) _requests.Add(file);
        }

        private void Work()
        {
            foreach (var path in _requests.GetConsumingEnumerable())
            {
                var baseName = Path.GetFileNameWithoutExtension(path);
                try
                {
                    if (!File.Exists(path)) continue;
                    string text;
                    var request = ReadRequest(path, out text);
                    path.SafeDelete();
                    if (request == null)
                    {
                        _logger.Error("Unreadable request " + path);
                        _folder.Dumped.FullFileName(baseName).SafeWrite(text);
                        continue;
                    }

                    var response = new NornetraRequest(_logger).SendRequest(request);
                    if (response.Result == "Success")
                    {
                        response.SerializeToFile(_folder.OutBox.FullFileName(baseName));
                        response.SerializeToFile(_folder.Complete.FullFileName(baseName));
                    }
                    else
                    {
                        _logger.Info("Dumped " + baseName + ": " + response.Result);
                        response.SerializeToFile(_folder.Dumped.FullFileName(baseName));
                    }
                }
                catch (Exception e)
                {
                    _logger.Error("Request " + path, e);
                }
            }
        }

        // The request may still be being written when its file appears: read again until it is whole.
        private static XDocument ReadRequest(string path, out string text)
        {
            text = string.Empty;
            for (var attempt = 0; attempt < ReadAttempts; attempt++)
            {
                text = path.SafeRead().RemoveInvalidXmlChars();
                try
                {
                    return XDocument.Parse(text);
                }
                catch (System.Xml.XmlException)
                {
                    Thread.Sleep(ReadRetryMilliseconds);
                }
            }
            return null;
        }

        public void Dispose()
        {
            if (_watcher != null) _watcher.Dispose();
            _requests.CompleteAdding();
        }
    }

    public static class Program
    {
        // ParserService.exe [folder holding CommunicatorIIConfig.xml / CommunicatorIIConfig0.xml; default: the program's folder]
        public static void Main(string[] args)
        {
            log4net.Config.XmlConfigurator.Configure();
            var container = args.Length > 0 ? new ConfigContainer(args[0]) : new ConfigContainer();
            using (var host = new ParserHost(container))
            {
                host.Start();
                Console.WriteLine("Parser serving " + container.ParserFolder.InBox);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
