namespace Velvono.Interfaces.Models
{
    public enum eSirenStatus
    {
        SIREN_OFF = 0,          // Siren off
        SIREN_ON = 1,           // Siren on
        SIREN_MUTED = 2 
    }
}
