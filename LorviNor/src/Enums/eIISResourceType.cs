/*
 * Kind of IIS resource an action targets: site or application pool.
 */
namespace LorviNor.Enums
{
    public enum eIISResourceType
    {
        Site = 1,
        ApplicationPool = 2
    }
}
