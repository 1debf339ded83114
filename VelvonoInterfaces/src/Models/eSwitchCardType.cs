/*
 * Switch card types stored as one byte, numbered zero through six.
 */
namespace Velvono.Interfaces.Models
{
    public enum eSwitchCardType : byte
    {
        NOT_AVAILABLE,
        NORMALY_OPEN,
        NORMALY_CLOSE,
        WINTCH,
        EMERGENCY,
        CURRENT_SENSE,
        Digital = 6
    }
}
