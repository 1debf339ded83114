/*
 * One confirmation kind, SwitchesChangesConfirmation, with the value zero.
 */
namespace Velvono.Interfaces.Models
{
    public enum eEventConfirmation
    {
        SwitchesChangesConfirmation
    }
}
