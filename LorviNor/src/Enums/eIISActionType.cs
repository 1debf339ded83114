/*
 * Whether an IIS operation stops or starts its target.
 */
namespace LorviNor.Enums
{
    public enum eIISActionType
    {
        StopIIS = 1,
        StartIIS = 2
    }
}
