/*
 * Steps of the file-copy phase, mostly in pairs of an in-progress and a completed state, numbered
 * from None = 0 upward in declaration order.
 */
namespace LorviNor.Enums
{
    public enum eCopyFilesState
    {
        None = 0,
        CreatingFolderUpgradeProgress,
        CreatedFolderUpgradeProgress,
        CopyingCurrentVersionToOldVersion,
        CopiedCurrentVersionToOldVersion,
        CopyingSourceVersionToNewVersion,
        CopiedSourceVersionToNewVersion,
        CopyingNewVersionToCurrentVersion,
        CopiedNewVersionToCurrentVersion,
        CopyingNewVersionFilesToTargetFolder,
        CopiedNewVersionFilesToTargetFolder,
        DeletingOldVersionFromCurrentVersionFolder,
        DeletedOldVersionFromCurrentVersionFolder,
        DeletingUpgradeProgressFolder
    }
}
