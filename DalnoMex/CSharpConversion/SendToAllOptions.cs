/*
 * Five options numbered from DenySendToAll at 0 to SendToAll at 4; the default value is
 * DenySendToAll.
 */
namespace DalnoMex
{
    public enum SendToAllOptions
    {
        DenySendToAll,
        CheckSetup,
        CheckRelays,
        CheckProcesor,
        SendToAll
    }
}
