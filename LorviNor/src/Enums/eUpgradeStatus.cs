/*
 * Stages of an upgrade run, as held in clsUpgradeStatus.CurrentStatus, with start, success and
 * failure values for upgrade, rollback, shutdown and preparation.
 */
namespace LorviNor.Enums
{
    public enum eUpgradeStatus
    {
        Start = 1,
        Validated = 2,
        FinilizedSuccessUpgrade = 7,

        StartUpgrade = 8,
        EndUpgrade = 9,
        UpgradeSucceed = 10,
        UpgradeFailed = 11,
        StartRollback = 12,
        RollbackSucceed = 13,
        RollbackFailed = 14,
        ReRunApplications = 15,
        StartShutdown = 16,
        ShutdownSucceed = 17,
        ShutdownFailed = 18,

        StartUpgradePrepare = 19,
        UpgradePrepareSucceed = 20,
        UpgradePrepareFailed = 21,
    }
}
