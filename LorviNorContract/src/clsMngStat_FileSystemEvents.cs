/*
 * Passes status text and folder renames to subscribers. Each Fire method does nothing when no
 * handler is attached. clsMngStat_FileSystemHelpers raises both events through one shared
 * instance.
 */
namespace LorviNor.Contract
{
    public class clsMngStat_FileSystemEvents
    {
        public delegate void OnFileSystemEventHandler(string prmStatus);
        public event OnFileSystemEventHandler OnFileSystemEvent;
        public delegate void OnFolderRenamedHandler(string prmFolderID, string prmFolderPath, string prmNewFolderPath);
        public event OnFolderRenamedHandler OnFolderRenamed;
        public void FireOnFileSystemEvent(string prmStatus)
        {
            OnFileSystemEvent?.Invoke(prmStatus);
        }
        public void FireOnFolderRenamed(string prmFolderID, string prmFolderPath, string prmNewFolderPath)
        {
            OnFolderRenamed?.Invoke(prmFolderID, prmFolderPath, prmNewFolderPath);
        }
    }
}
