/*
 * Appends caller-tagged lines to one fixed trace file under a static lock. The first call in each
 * process deletes any earlier file, so every run starts empty.
 */
using System.IO;
using System.Runtime.CompilerServices;

namespace RNBLNext.Interface
{
    public class TraceLogger
    {
        private static string _Filename = @"C:\parserfolder\ElementTrace.txt";
        private static readonly object SyncObj = new object();
        private static bool _IsNew = true;
        /// <summary>
        /// The compiler fills functionName with the calling member's name, and a null msg leaves
        /// nothing after the colon.
        /// </summary>
        public static void Log(object msg = null, [CallerMemberName]string functionName = null)
        {
            lock (SyncObj)
            {
                if (_IsNew)
                {
                    _IsNew = false;
                    if (File.Exists(_Filename))
                        File.Delete(_Filename); // start new each time
                }
                string line = $"{functionName}: {msg} \n";
                File.AppendAllText(_Filename, line);
            }
        }
    }
}
