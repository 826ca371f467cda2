// Stand-in for Prism 5's Microsoft.Practices.Prism.Bootstrapper and UnityExtensions.UnityBootstrapper: Run makes the
// logger, module catalog and Unity container with Prism's services (IEventAggregator, IRegionManager, module
// manager, service locator), then the shell and the modules.
using System;
using System.Windows;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.ServiceLocation;
using Microsoft.Practices.Unity;

namespace Microsoft.Practices.Prism
{
    public abstract class Bootstrapper
    {
        internal ILoggerFacade Logger { get; set; }

        internal IModuleCatalog Catalog { get; set; }

        protected DependencyObject Shell { get; set; }

        public abstract void Run();

        protected virtual IModuleCatalog CreateModuleCatalog()
        {
            return new ModuleCatalog();
        }

        protected abstract void ConfigureServiceLocator();

        protected abstract DependencyObject CreateShell();

        protected virtual void InitializeShell()
        {
        }

        internal void InitializeModules()
        {
            ServiceLocator.Current.GetInstance<IModuleManager>().Run();
        }
    }
}

namespace Microsoft.Practices.Prism.UnityExtensions
{
    public abstract class UnityBootstrapper : Bootstrapper
    {
        public IUnityContainer Container { get; protected set; }

        /// <summary>
        /// Prism's Run also calls the overridable CreateLogger and ConfigureModuleCatalog,
        /// configures region adapter mappings and default region behaviors, and sets the region
        /// manager on the shell; this stub skips those steps and always uses a TextLogger.
        /// </summary>
        public override void Run()
        {
            Logger = new TextLogger();
            Catalog = CreateModuleCatalog();
            if (Catalog == null)
                throw new InvalidOperationException("The IModuleCatalog is required and cannot be null in order to initialize the modules.");
            Container = new UnityContainer();
            ConfigureContainer();
            ConfigureServiceLocator();
            Shell = CreateShell();
            if (Shell != null)
                InitializeShell();
            if (Container.IsRegistered(typeof(IModuleManager), null))
                InitializeModules();
        }

        /// <summary>
        /// Prism also registers region adapter mappings, the region view registry, the region
        /// behavior factory and the navigation services here; this stub does not register them.
        /// </summary>
        protected virtual void ConfigureContainer()
        {
            Container.RegisterInstance<ILoggerFacade>(Logger);
            Container.RegisterInstance(Catalog);
            RegisterTypeIfMissing(typeof(IServiceLocator), typeof(UnityServiceLocatorAdapter));
            RegisterTypeIfMissing(typeof(IModuleInitializer), typeof(ModuleInitializer));
            RegisterTypeIfMissing(typeof(IModuleManager), typeof(ModuleManager));
            RegisterTypeIfMissing(typeof(IRegionManager), typeof(RegionManager));
            RegisterTypeIfMissing(typeof(IEventAggregator), typeof(EventAggregator));
        }

        protected override void ConfigureServiceLocator()
        {
            var locator = Container.Resolve<IServiceLocator>();
            ServiceLocator.SetLocatorProvider(() => locator);
        }

        /// <summary>Registers a singleton unless the application registered the type already.</summary>
        private void RegisterTypeIfMissing(Type fromType, Type toType)
        {
            if (Container.IsRegistered(fromType, null))
            {
                Logger.Log("Type '" + fromType.Name + "' was already registered by the application. Skipping...", Category.Debug, Priority.Low);
                return;
            }
            Container.RegisterType(fromType, toType, null, new ContainerControlledLifetimeManager());
        }
    }

    public class UnityServiceLocatorAdapter : UnityServiceLocator
    {
        public UnityServiceLocatorAdapter(IUnityContainer unityContainer)
            : base(unityContainer)
        {
        }
    }

    public static class UnityContainerHelper
    {
        /// <summary>Resolves T, or gives default(T) when the container can't.</summary>
        public static T TryResolve<T>(this IUnityContainer container)
        {
            try
            {
                return container.Resolve<T>();
            }
            catch (Exception)
            {
                return default(T);
            }
        }
    }
}
