/*
 * Password levels from OWNER at zero through five users to VISITOR at six.
 */
namespace Velvono.Interfaces.Models
{
    public enum ePasswordLevel
    {
        OWNER = 0,
        USER1,
        USER2,
        USER3,
        USER4,
        USER5,
        VISITOR
    }
}
