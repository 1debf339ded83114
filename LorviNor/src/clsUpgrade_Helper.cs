/*
 * Derives the folder layout of an upgrade from a source path and a target path, and copies
 * directory trees. Under the target sits UpgradeProgress, holding NewVersionFiles and
 * BackupOldVersionFiles, with a CurrentVersion folder beside it. Most properties build a fresh
 * DirectoryInfo from the stored paths on every read, returning null when the path they depend on
 * is null or empty, and do not check that the folder exists. copySourceToTarget works on the paths
 * passed to it, not on the stored ones.
 */
using System.Linq;

namespace LorviNor
{
  class clsUpgrade_Helper
  {
    private string targetPath;
    private string srcPath;
    public clsUpgrade_Helper(string prmSrcPath, string prmTargetPath) 
    {
      targetPath = prmTargetPath;
      srcPath = prmSrcPath;
    }

    public System.IO.DirectoryInfo SourceDirectory
    {
      get
      {
        System.IO.DirectoryInfo targetDir = null;
        if (!string.IsNullOrEmpty(srcPath))
        {
          targetDir = new System.IO.DirectoryInfo(srcPath);
        }
        return targetDir;
      }
    }

    public System.IO.DirectoryInfo TargetDirectory
    {
      get
      {
        System.IO.DirectoryInfo targetDir = null;
        if (!string.IsNullOrEmpty(targetPath))
        {
          targetDir = new System.IO.DirectoryInfo(targetPath);
        }
        return targetDir;
      }
    }

    public System.IO.DirectoryInfo UpgradeProgressDirectory
    {

      get
      {
        System.IO.DirectoryInfo upgradeProgressDir = null;
        if (TargetDirectory != null)
        {
          // For a target of C:\App this gives C:\App\UpgradeProgress; the backslash is written
          // literally rather than added through Path.Combine.
          upgradeProgressDir = new System.IO.DirectoryInfo($@"{TargetDirectory.FullName}\{"UpgradeProgress"}");
        }

        return upgradeProgressDir;
      }
    }

    public System.IO.DirectoryInfo UpgradeProgress_NewVersionDirectory
    {
      get
      {
        System.IO.DirectoryInfo newVersionFilesDir = null;
        if (UpgradeProgressDirectory != null)
        {
          newVersionFilesDir = new System.IO.DirectoryInfo($@"{UpgradeProgressDirectory.FullName}\{"NewVersionFiles"}");
        }

        return newVersionFilesDir;
      }
    }

    public System.IO.DirectoryInfo UpgradeProgress_NewVersionDirectory_Files
    {
      get
      {
        System.IO.DirectoryInfo newVersionFilesValuesDir = null;
        if (UpgradeProgress_NewVersionDirectory != null)
        {
          // Unlike the other properties this one reads the disk: NewVersionFiles must contain at
          // least one subfolder whose children include one named Files, otherwise First throws
          // InvalidOperationException.
          newVersionFilesValuesDir = UpgradeProgress_NewVersionDirectory
                                                    .GetDirectories()
                                                    .First()
                                                    .GetDirectories()
                                                    .First(e => e.Name == "Files")
                                                    ;
        }
        return newVersionFilesValuesDir;
      }
    }

    public System.IO.DirectoryInfo UpgradeProgress_OldVersionDirectory
    {
      get
      {
        System.IO.DirectoryInfo oldVersionFilesDir = null;
        if (UpgradeProgressDirectory != null)
        {
          oldVersionFilesDir = new System.IO.DirectoryInfo($@"{UpgradeProgressDirectory.FullName}\{"BackupOldVersionFiles"}");
        }

        return oldVersionFilesDir;
      }
    }

    public System.IO.DirectoryInfo CurrentVersionDirectory
    {
      get
      {
        System.IO.DirectoryInfo RestDir = null;
        if (TargetDirectory != null)
        {
          RestDir = new System.IO.DirectoryInfo($@"{TargetDirectory.FullName}\{"CurrentVersion"}");
        }
        return RestDir;
      }
    }

    /// <summary>
    /// Recursively mirrors prmSrcPath into prmTargetPath: each subfolder is created in the target
    /// if missing and filled by a recursive call before the files of the current level are copied,
    /// and existing files with the same name are overwritten. The top-level prmTargetPath is not
    /// created here, so it must exist before the call.
    /// </summary>
    public void copySourceToTarget(string prmSrcPath, string prmTargetPath)
    {
      foreach (string dirPath in System.IO.Directory.GetDirectories(prmSrcPath))
      {
        string dirPathName = System.IO.Path.GetFileName(dirPath);
        //Create all of the directories
        if (!System.IO.Directory.Exists(System.IO.Path.Combine(prmTargetPath, dirPathName)))
          System.IO.Directory.CreateDirectory(System.IO.Path.Combine(prmTargetPath, dirPathName));
        copySourceToTarget(dirPath, System.IO.Path.Combine(prmTargetPath, dirPathName));
      }

      //Copy all the files
      foreach (string newPath in System.IO.Directory.GetFiles(prmSrcPath))
        System.IO.File.Copy((newPath), System.IO.Path.Combine(prmTargetPath, System.IO.Path.GetFileName(newPath)), true);
    }
  }
}
