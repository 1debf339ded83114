using System.IO;

namespace CommunicatorIICommon
{
    /// <summary>
    /// The folders that serve one program as message queues: {base}/{name}_InBox, _OutBox, _Complete, _Dumped and _Uncomplete.
    /// </summary>
    public class FolderGroup
    {
        /// <summary>
        /// One folder of the group and the extension of the files written into it.
        /// </summary>
        public class FolderBox
        {
            public string Name { get; }
            public string Ext { get; }

            public FolderBox(string name, string ext)
            {
                Name = name;
                Ext = ext;
            }

            public string FullFileName(string fileNameBase)
            {
                return Path.Combine(Name, fileNameBase + Ext);
            }

            public static implicit operator string(FolderBox box)
            {
                return box.Name;
            }

            public override string ToString()
            {
                return Name;
            }
        }

        public FolderBox InBox { get; }
        public FolderBox OutBox { get; }
        public FolderBox Complete { get; }
        public FolderBox Dumped { get; }
        public FolderBox Uncomplete { get; }

        public FolderGroup(string baseFolder, string name)
        {
            InBox = new FolderBox(Path.Combine(baseFolder, name + "_InBox"), ".req");
            OutBox = new FolderBox(Path.Combine(baseFolder, name + "_OutBox"), ".resp");
            Complete = new FolderBox(Path.Combine(baseFolder, name + "_Complete"), ".complete");
            Dumped = new FolderBox(Path.Combine(baseFolder, name + "_Dumped"), ".dumped");
            Uncomplete = new FolderBox(Path.Combine(baseFolder, name + "_Uncomplete"), ".uncomplete");
        }

        public FolderGroup(FolderGroup other)
        {
            InBox = other.InBox;
            OutBox = other.OutBox;
            Complete = other.Complete;
            Dumped = other.Dumped;
            Uncomplete = other.Uncomplete;
        }

        private FolderBox[] All => new[] { InBox, OutBox, Complete, Dumped, Uncomplete };

        public void CreateAll()
        {
            foreach (var box in All) Directory.CreateDirectory(box.Name);
        }

        /// <summary>
        /// Deletes the files left in the group's folders.
        /// </summary>
        public void CleanAll()
        {
            foreach (var box in All)
            {
                if (!Directory.Exists(box.Name)) continue;
                foreach (var file in Directory.GetFiles(box.Name)) file.SafeDelete();
            }
        }
    }
}
