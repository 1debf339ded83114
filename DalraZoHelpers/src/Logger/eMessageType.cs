/*
 * Message kinds numbered 1 to 5; default(eMessageType) is 0, which has no name.
 */
namespace DalraZo.Helpers.Logger
{
    public enum eMessageType
    {
        Error = 1,
        Info = 2,
        Warning = 3,
        UnHandled = 4,
        Other = 5
    }
}
