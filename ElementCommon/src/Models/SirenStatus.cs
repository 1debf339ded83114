/*
 * Siren states as int codes: 0 off, 1 on, 2 muted.
 */
namespace Element.Common.Models
{
    public enum SirenStatus : int
    {
        SIREN_OFF,
        SIREN_ON,
        SIREN_MUTED
    }
}
