/*
 * Internal contract that exposes only an action name.
 */
namespace LorviNor.Interfaces
{
    internal interface ISystemAction
    {
        string ActionName { get; }
    }
}
