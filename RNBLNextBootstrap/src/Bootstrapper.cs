using Element.Common.Interfaces;
using Element.Common.Std.Services;
using Element.Net.Services;
using Element.RNBLNext.Services;
using Microsoft.Practices.Unity;

namespace RNBLNext.Bootstrap
{
    /// <summary>
    /// Wires the engine's services in one Unity container (each a singleton) and hands the container to the models' service locator.
    /// </summary>
    public class Bootstrapper : IRnblServiceLocator
    {
        private static Bootstrapper _Instance;
        private static readonly object Sync = new object();

        public static Bootstrapper Instance
        {
            get
            {
                lock (Sync)
                    return _Instance ?? (_Instance = new Bootstrapper());
            }
        }

        public IUnityContainer Container { get; }

        private Bootstrapper()
        {
            Container = new UnityContainer()
                .RegisterTypeAsSingelton<IRnblLoggerService, Logger>()
                .RegisterTypeAsSingelton<Element.Common.Interfaces.IConfigurationService, ConfigurationService>()
                .RegisterTypeAsSingelton<IConsoleService, ConsoleService>()
                .RegisterTypeAsSingelton<IDialogService, DialogServiceStub>()
                .RegisterTypeAsSingelton<IFileSystemService, FileSystemService>()
                .RegisterTypeAsSingelton<IMetaDataService, MetaDataService>()
                .RegisterTypeAsSingelton<IHalService, HalService>()
                .RegisterTypeAsSingelton<IDataConverterService, DataConverterService>()
                .RegisterTypeAsSingelton<IControllerManager, ControllerManager>()
                .RegisterTypeAsSingelton<IRnblService, RnblService>();
            RnblServiceLocator.Instance.Locator = this;
        }

        public TService GetInstance<TService>() => Container.Resolve<TService>();

        public IRnblLoggerService Logger => GetInstance<IRnblLoggerService>();

        public IControllerManager ControllerManager => GetInstance<IControllerManager>();

        public IRnblService RnblService => GetInstance<IRnblService>();

        public IHalService HalService => GetInstance<IHalService>();
    }
}
