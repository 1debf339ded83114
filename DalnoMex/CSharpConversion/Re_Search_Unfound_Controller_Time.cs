/*
 * Each member's value equals the multiplier in its name, covering the even numbers 2 to 20; for
 * example, MainScreenRefreashTime_X6 is 6. Zero names no member.
 */
namespace DalnoMex
{
    public enum Re_Search_Unfound_Controller_Time
    {
        MainScreenRefreashTime_X2 = 2,
        MainScreenRefreashTime_X4 = 4,
        MainScreenRefreashTime_X6 = 6,
        MainScreenRefreashTime_X8 = 8,
        MainScreenRefreashTime_X10 = 10,
        MainScreenRefreashTime_X12 = 12,
        MainScreenRefreashTime_X14 = 14,
        MainScreenRefreashTime_X16 = 16,
        MainScreenRefreashTime_X18 = 18,
        MainScreenRefreashTime_X20 = 20
    }
}
