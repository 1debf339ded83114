/*
 * System states numbered implicitly from Connecting at zero, so each value depends on list
 * position. Unknown is pinned at 13, right after BackgroundReady at 12, and later members count on
 * to CompletedManual at 37.
 */
namespace Velvono.Interfaces.Models
{
    public enum eSystemStates
    {
        Connecting = 0,
        Connected,
        ConnectedANDStartSearch,
        Searching,
        Loading,
        HouseFound,
        HouseNotFound,
        Ready,
        ReadyEmptySite,
        Shutdown,
        ScanTimeout   ,              
        BackgroundConnecting,
        BackgroundReady,
        Unknown = 13,
        Standby,
        NEW,
        COMMUNICATION,
        ERROR,
        Finished,
        error,
        farmAborted,
        farmStoped,
        retStop,
        scanStart,
        TriggerScan,
        ScanFinished,
        GroupConfigurationRequired,
        SCAN_CREAT__ENDED,
        SCAN_CREAT__ADVANCE_MENU_CREATION_FAILED,
        SCAN_CREAT__READING_MISSING_PROPERTIES_FAILD,
        SystemBooting,
        GeneraScanning,
        ScanningSucceededStopped,
        ScanningFailed,
        ReadingMachineStatus,
        SystemReady,
        UpdatingMachineStatus,
        CompletedManual,
        // the gateway's names for the engine's Ready state (the engines set no other)
        Online = Ready,
        /// <summary>
        /// Like Online, this shares Ready's value 7, so a switch cannot give the three separate
        /// cases and ToString may return any of these names.
        /// </summary>
        Collecting = Ready

    }
}
