/*
 * Icons for temperature sensors, from None at zero to eEggRoomIcon at eight.
 */
namespace Velvono.Interfaces.Models
{
    public enum eTemperatureSensorsIcon
    {
        None = 0,
        eInsideIcon,
        eOutsideIcon,
        eAtticIcon,
        eEmergencyIcon,
        eCircuitBreakerIcon,
        eWindChillIcon,
        eTunnelIcon,
        eEggRoomIcon
    }
}
