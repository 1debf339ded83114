/*
 * Deletes a folder tree when it exists; a missing folder is a no-op. A first walk sets every
 * nested folder and file to Normal attributes so that read-only entries can be removed. A second
 * recursive pass deletes the files, then the subfolders, then each emptied folder. The returned
 * result's IsSucceed is not set here.
 */
using LorviNor.Classes;
using LorviNor.Enums;
using LorviNor.Interfaces;
using System.IO;


namespace LorviNor.SystemActions
{
    internal class clsAction_DeleteFolder : ISystemAction
    {
        #region ISystemAction Members

        public string ActionName
        {
            get
            {
                return "DeleteFolder";
            }
        }

        public clsSystemActionResult Execute(string prmFolderPath, string prmUserLogMessage)
        {
            clsSystemActionResult systemActionResultObj = new clsSystemActionResult();

            if (!string.IsNullOrWhiteSpace(prmUserLogMessage))
            {
                clsLogMessage logMessageObj = new clsLogMessage(prmUserLogMessage);
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
            }

            DirectoryInfo directoryInfoObj = new DirectoryInfo(prmFolderPath);

            if (directoryInfoObj.Exists)
            {
                SetDirectoryAttributesToNormal(directoryInfoObj);

                deleteDirectory(prmFolderPath);
            }

            return systemActionResultObj;

        }

        /// <summary>
        /// The order is required because Directory.Delete with recursive set to false throws unless
        /// the folder is already empty. Each file's attributes are reset again just before it is
        /// deleted.
        /// </summary>
        private void deleteDirectory(string target_dir)
        {
            string[] files = Directory.GetFiles(target_dir);
            string[] dirs = Directory.GetDirectories(target_dir);

            foreach (string file in files)
            {
                File.SetAttributes(file, FileAttributes.Normal);
                File.Delete(file);
            }

            foreach (string dir in dirs)
            {
                deleteDirectory(dir);
            }

            Directory.Delete(target_dir, false);
        }

        #endregion

        /// <summary>
        /// Children are processed before their parent's own attributes are changed. The folder
        /// passed in keeps its attributes; only its contents are reset.
        /// </summary>
        public static void SetDirectoryAttributesToNormal(DirectoryInfo prmDirectory)
        {
            foreach (var subDirectory in prmDirectory.GetDirectories())
            {
                SetDirectoryAttributesToNormal(subDirectory);
                subDirectory.Attributes = FileAttributes.Normal;
            }

            foreach (var file in prmDirectory.GetFiles())
            {
                file.Attributes = FileAttributes.Normal;
            }
        }

    }
}
