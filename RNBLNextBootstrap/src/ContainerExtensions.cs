/*
 * Adds Unity registration shortcuts that map TFrom to TTo under a
 * ContainerControlledLifetimeManager, so the container gives out one shared TTo instance; both
 * return the container so calls can be chained.
 */
using Microsoft.Practices.Unity;

namespace RNBLNext.Bootstrap
{
    public static class ContainerExtensions
    {
        public static IUnityContainer RegisterTypeAsSingelton<TFrom, TTo>(this IUnityContainer container)
            where TTo : TFrom
        {
            return container.RegisterType<TFrom, TTo>(new ContainerControlledLifetimeManager());
        }

        public static IUnityContainer RegisterTypeAsSingelton<TFrom, TTo>(this IUnityContainer container, string name)
            where TTo : TFrom
        {
            return container.RegisterType<TFrom, TTo>(name, new ContainerControlledLifetimeManager());
        }
    }
}
