namespace LorviNor.Contract.Enums
{
    public enum eUpgradeActionTypes
    {
        DownloadRequestedOrDownloadResume = 1,
        DownloadRequestCompletedSuccessfully,
        eInstallStart,
        eInstallEnd
    }
}
