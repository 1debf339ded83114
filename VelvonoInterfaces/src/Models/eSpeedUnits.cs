/*
 * Speed units numbered implicitly; Feetperhour is pinned at five, right after FEET_MIN.
 */
namespace Velvono.Interfaces.Models
{
    public enum eSpeedUnits
    {
        KM_H, 
        MILE_H,
        M_SEC,
        FEET_SEC,
        FEET_MIN,
        Feetperhour = 5
    }
}
