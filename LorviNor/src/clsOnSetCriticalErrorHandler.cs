/*
 * Callback signature reporting whether a critical error state is set.
 */
namespace LorviNor
{
    public delegate void OnSetCriticalErrorHandler(bool prmIsCriticalError);
}
