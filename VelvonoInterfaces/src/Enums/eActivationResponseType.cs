/*
 * Response to an activation; the default zero value means Ignore.
 */
namespace Velvono.Interfaces.Enums
{
    public enum eActivationResponseType
    {
        Ignore = 0,
        Accept =1,
        Reject = 2
    }
}
