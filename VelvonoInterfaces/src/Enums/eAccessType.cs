/*
 * Access levels with implicit values, from None at zero to Inherit at five.
 */
namespace Velvono.Interfaces.Enums
{
    public enum eAccessType
    {
        None,
        Admin,
        ReadWrite,
        ReadOnly,
        NotAuthorized,
        Inherit
    }
}
