/*
 * Two log detail modes; starting at 1 leaves default(eLogDetailsMode) unnamed.
 */
namespace DalraZo.Helpers.Logger
{
    public enum eLogDetailsMode
    {
        Normal = 1,
        Full = 2
    }
}
