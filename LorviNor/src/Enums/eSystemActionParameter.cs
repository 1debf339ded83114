/*
 * Keys of the external-parameter dictionary passed to ISystemVersion steps. Values are objects,
 * and clsMngState_LorviNorManager reads UpgradePath and UpgradeProgressPath through ToString as
 * folder paths.
 */
namespace LorviNor.Enums
{
    public enum eSystemActionParameter
    {
        ServiceName = 1,
        SourcePath = 2,
        TargetPath = 3,
        ProcessName = 4,
        ApplicationFolder = 5,
        RollbackStatus = 6,
        CurrentVersionPath = 7,
        OldCurrentVersionPath = 8,
        ProdPath = 9,
        UpgradeProgressPath = 10,
        UpgradePath = 11,
        NewFolderPath = 12,
        BackupFolderPath = 13,
        CurrenctVersionFolderPath = 14,
        UpgradeLogFilenamePath = 15,
        UpgradeProgressFilename = 16,

        ComboxSqlCeConnStr = 18,
        Touch_DalraZoFolder = 19,
        Touch_WrapperAppFolder = 20,
        Touch_RNBLFolder = 21,
        ServiceActivatorAppFolder = 22
    }
}
