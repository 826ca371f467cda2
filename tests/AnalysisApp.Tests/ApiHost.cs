using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Api;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Persistence;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Configuration;

namespace AnalysisApp.Tests
{
    /// <summary>
    /// The API mode's host part without WPF (the factory's ModalDialogService and the bootstrapper's
    /// view registrations need PresentationFramework, which Mono lacks): the container from the
    /// program's shipped .config, and the modules and test repositories found beside the program.
    /// </summary>
    internal static class ApiHost
    {
        internal static readonly List<string> Skipped = new List<string>();

        internal static readonly string Base = Path.GetDirectoryName(typeof(ApiHost).Assembly.Location);

        /// <summary>The container as AnalysisBootstrapper.ConfigureServiceLocator configures it from the shipped .config.</summary>
        internal static IUnityContainer ConfiguredContainer()
        {
            var container = new UnityContainer();
            var config = ConfigurationManager.OpenExeConfiguration(typeof(AnalysisServiceFactory).Assembly.Location);
            ((UnityConfigurationSection)config.GetSection("unity")).Configure(container, "container");
            // As UnityBootstrapper.ConfigureContainer.
            container.RegisterInstance<IEventAggregator>(new EventAggregator());
            container.RegisterType<IRegionManager, RegionManager>(new ContainerControlledLifetimeManager());
            if (!SettingsManager.IsUsingLocalFile)
            {
                SettingsManager.IsUsingLocalFile = true;
                new SettingsManager(container.Resolve<IXmlSerializationService>());
            }

            // As AnalysisServiceFactory.Create: the settings convert with this container's units.
            SettingsManager.Instance.UnitService = container.Resolve<IUnitService>();

            return container;
        }

        internal static IUnityContainer Container { get; private set; }

        internal static AnalysisService Create(string testFolder)
        {
            Directory.SetCurrentDirectory(Base);
            PersistenceModuleSettings.Instance.Settings.RootFolderPath = testFolder;
            var container = Container = ConfiguredContainer();
            var databases = new DatabaseConfigurationService();
            databases.Load(true);
            container.RegisterInstance<IDatabaseConfigurationService>(databases);

            // As the bootstrapper's scan: every analysis module and test repository in the DLLs beside the program, by interface name.
            foreach (var file in Directory.GetFiles(Base, "*.dll"))
            {
                Type[] types;
                try { types = Assembly.LoadFrom(file).GetTypes(); }
                catch (Exception) { continue; }
                foreach (var t in types.Where(t => !t.IsInterface && !t.IsAbstract))
                {
                    if (t.GetInterfaces().Any(i => i.Name == typeof(IAnalysisModule).Name))
                        container.RegisterType(typeof(IAnalysisModule), t, t.FullName, new ContainerControlledLifetimeManager());
                    if (t.GetInterfaces().Any(i => i.Name == typeof(ITestRepository).Name))
                        container.RegisterType(typeof(ITestRepository), t, t.FullName);
                }
            }

            new InfrastructureModule(container).Initialize();

            // ResolveAll, one module at a time: under Mono a module whose constructor touches WPF can't be built and is left out.
            var modules = new List<IAnalysisModule>();
            foreach (var name in container.Registrations.Where(r => r.RegisteredType == typeof(IAnalysisModule)).Select(r => r.Name).ToList())
            {
                try { modules.Add(container.Resolve<IAnalysisModule>(name)); }
                catch (Exception) { Skipped.Add(name); }
            }

            return new AnalysisService(container.Resolve<ITestRepositoryProvider>(), modules, container.Resolve<IStringService>());
        }

        /// <summary>Opens the sample linear test (channel ATA, runs 0 1 2 / 2.5 1.5 0.5 / 0.2 1.2 2.2 / 2.7 1.7 0.7 µm) as `-open file` does: through the current repository.</summary>
        internal static Meltazo.Calibration.Valrevia.Model.Test.AnalysisTestDocument Sample(string folder)
        {
            string file = Path.Combine(folder, "Sample.rtl");
            File.Copy(Path.Combine(Base, "Data", "Sample.rtl"), file, true);
            return (Meltazo.Calibration.Valrevia.Model.Test.AnalysisTestDocument)Container.Resolve<ITestRepositoryProvider>().Current.OpenTest(file, null);
        }
    }
}
