/*
 * Switch states from SW_OFF at zero to SW_NOT_CONNECTED at three.
 */
namespace Velvono.Interfaces.Models
{
    public enum eSwitchStatus
    {
        SW_OFF = 0,
        SW_ON,
        SW_AUTO, 
        SW_NOT_CONNECTED
    }
}
