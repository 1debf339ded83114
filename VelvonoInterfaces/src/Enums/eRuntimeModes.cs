/*
 * Four runtime modes numbered from one; a zero value matches none.
 */
namespace Velvono.Interfaces.Enums
{
    public enum eRuntimeModes
    {
        TouchController =1,
        Gateway = 2,
        Web = 3,
        Standby = 4
    }
}
