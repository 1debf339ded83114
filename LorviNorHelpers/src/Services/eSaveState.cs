/*
 * Pending persistence action for an item; None, zero, is the default value.
 */
namespace LorviNor.Helpers.Services
{
    public enum eSaveState
    {
        None    = 0,
        New     = 1,
        Modify  = 2,
        Delete  = 3
    }
}
