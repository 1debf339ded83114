using System.IO;
using System.Threading;
using CommunicatorIICommon;
using SMSEmailSenderCommon;

namespace SmsSenderService
{
    /// <summary>
    /// Watches the SMS folder's InBox: each message file (kind$number$key$CommunicatorII.req) goes to the send queue
    /// and is answered in the OutBox; while the modem is not ready the files wait in the InBox.
    /// </summary>
    public class MyFileSystemWatcher
    {
        private static volatile bool _isModemReady;
        private static MyFileSystemWatcher _current;
        private readonly MessageQueue _queue;
        private readonly FolderGroup _folder;
        private readonly FileSystemWatcher _watcher;

        public MyFileSystemWatcher(MessageQueue queue)
        {
            _queue = queue;
            _folder = new ConfigContainer().SmsFolder;
            _folder.CreateAll();
            _watcher = new FileSystemWatcher(_folder.InBox);
            _watcher.Created += (sender, e) => Take(e.FullPath);
            _watcher.Renamed += (sender, e) => Take(e.FullPath);
            _watcher.EnableRaisingEvents = true;
            _current = this;
        }

        /// <summary>
        /// Once the modem is ready, sends the files that waited for it.
        /// </summary>
        public static void SetIsModemReady(bool isModemReady)
        {
            _isModemReady = isModemReady;
            if (isModemReady && _current != null)
            {
                foreach (string fileName in Directory.GetFiles(_current._folder.InBox))
                {
                    _current.Take(fileName);
                }
            }
        }

        private void Take(string fileName)
        {
            lock (_queue)
            {
                WaitUntilWritten(fileName);
                if (!_isModemReady || !File.Exists(fileName))
                {
                    return;
                }
                string name = Path.GetFileNameWithoutExtension(fileName);
                _queue.Add(name, fileName.SafeRead());
                string reply = _folder.OutBox.FullFileName(name);
                reply.SafeDelete();
                File.Move(fileName, reply);
            }
        }

        private static void WaitUntilWritten(string fileName)
        {
            long length = -1;
            while (File.Exists(fileName) && new FileInfo(fileName).Length != length)
            {
                length = new FileInfo(fileName).Length;
                Thread.Sleep(200);
            }
        }
    }
}
