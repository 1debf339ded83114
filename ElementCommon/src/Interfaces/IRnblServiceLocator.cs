/*
 * Resolves a service instance by its type.
 */
namespace Element.Common.Interfaces
{
    public interface IRnblServiceLocator
    {
        TService GetInstance<TService>();
    }
}
