using Element.Common.Interfaces;

namespace Element.Common.Std.Services
{
    /// <summary>
    /// The engine's service locator: the models reach the services through it; the bootstrapper hands it the container.
    /// </summary>
    public class RnblServiceLocator : IRnblServiceLocator
    {
        public static RnblServiceLocator Instance { get; } = new RnblServiceLocator();

        public IRnblServiceLocator Locator { get; set; }

        public TService GetInstance<TService>() => Locator.GetInstance<TService>();

        public IRnblLoggerService GetLogger() => GetInstance<IRnblLoggerService>();

        public IMetaDataService GetMetaDataService() => GetInstance<IMetaDataService>();

        public IControllerManager GetControllerManager() => GetInstance<IControllerManager>();

        public IHalService GetHalService() => GetInstance<IHalService>();
    }
}
