using System;
using System.IO;
using System.Linq;

namespace CommunicatorIICommon
{
    /// <summary>
    /// The folder that holds the configuration files: the one given, or else the program's own folder.
    /// </summary>
    public class ActualFolder
    {
        private readonly string[] _candidates;

        public string Value { get; private set; }

        public ActualFolder() : this(AppDomain.CurrentDomain.BaseDirectory)
        {
        }

        public ActualFolder(string folderName)
        {
            _candidates = new[] { folderName };
            Value = folderName;
        }

        /// <summary>
        /// Points Value at the first candidate folder that holds fileName; false when none does.
        /// </summary>
        public bool Choose(string fileName)
        {
            var found = _candidates.FirstOrDefault(folder => File.Exists(Path.Combine(folder, fileName)));
            if (found == null) return false;
            Value = found;
            return true;
        }
    }
}
