using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Meltazo.Calibration.CombinedReport;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0;
using Meltazo.Calibration.Valrevia.Presentation.UI;
using Meltazo.Calibration.Valrevia.TestExplorer.ViewModels;
using Microsoft.Practices.Unity;
using Xunit;

namespace AnalysisApp.Tests
{
    /// <summary>Jobs 2 and 3: the command line and the container wiring of the program's start.</summary>
    public class StartTests
    {
        [Fact]
        public void CommandLineOptionsAreParsedIntoTheirSettings()
        {
            var plugin = Guid.NewGuid();
            var test = Guid.NewGuid();
            var args = new CommandLineArgs(new[] { "-log", "true", "-mode", " Haresnape ", "-plugin", plugin.ToString(), "-database", "Lab", "-openfromdb", test.ToString(), "-admin" });

            Assert.True(args.IsLoggingEnabled);
            Assert.True(args.IsModeHaresnape);
            Assert.Equal(plugin, args.SelectedPluginGuid);
            Assert.Equal("Lab", args.SelectedDatabaseRepository);
            Assert.Equal(test, args.SelectedTestGuid);
            Assert.True(args.IsAdminMode);
        }

        [Fact]
        public void BadOptionsFallBackToTheirDefaults()
        {
            // A key followed by another key keeps no value; a malformed GUID or flag gives the default;
            // an unknown option is left in Args, where the shell answers it with the usage text.
            var args = new CommandLineArgs(new[] { "-log", "-plugin", "not-a-guid", "-openfromdb", "-bogus" });

            Assert.False(args.IsLoggingEnabled);
            Assert.Equal(Guid.Empty, args.SelectedPluginGuid);
            Assert.Equal(Guid.Empty, args.SelectedTestGuid);
            Assert.False(args.IsAdminMode);
            Assert.Contains("-bogus", args.Args);
            Assert.Equal(string.Empty, new CommandLineArgs().SelectedDatabaseRepository);
        }

        [Fact]
        public void DatabaseOptionSelectsTheConfigurationOfThatName()
        {
            string dir = Path.Combine(Path.GetTempPath(), "AnalysisApp.Tests", Guid.NewGuid().ToString("N"));
            string shipped = DatabaseConfigurationService.ConfigurationPath;
            DatabaseConfigurationService.ConfigurationPath = Path.Combine(dir, shipped);
            try
            {
                var stored = new DatabaseConfigurationService();
                stored.AddConfig(new TestRepositoryConfig { ShortName = "Local" });
                stored.AddConfig(new TestRepositoryConfig { ShortName = "Lab", DatabaseType = typeof(MongoRepository).FullName });
                stored.Save();

                var start = new AnalysisBootstrapper { CmdArgs = new CommandLineArgs(new[] { "-database", "lab" }) };
                // The start goes on past the choice only as far as the test host allows (no entry assembly; no WPF views under Mono).
                try { start.Run(); } catch (Exception) { }
                Assert.Equal("Lab", start.Container.Resolve<IDatabaseConfigurationService>().Current.ShortName);
            }
            finally
            {
                DatabaseConfigurationService.ConfigurationPath = shipped;
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void OnAnEmptyProfileTheSettingsAreWrittenWhereTheFirstLaunchResetDeletesThem()
        {
            // Mono's LocalApplicationData is $XDG_DATA_HOME (else ~/.local/share, HOME read once at start); the
            // bootstrapper and the combined report keep it in statics, so the start runs in a new domain.
            string profile = Path.Combine(Path.GetTempPath(), "AnalysisApp.Tests", Guid.NewGuid().ToString("N"));
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", profile);
            AppDomain domain = AppDomain.CreateDomain("empty profile", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                domain.DoCallBack(StartOnTheProfile);
                string explore = Path.Combine(profile, "Explore");
                Assert.Equal(new[] { "CombineReportSortSettings.xml", "DatabaseConfiguration_Beta.xml", "GlobalSettings.xml" }, Directory.GetFiles(explore).Select(Path.GetFileName).OrderBy(f => f, StringComparer.Ordinal));

                domain.DoCallBack(FirstLaunchReset);
                Assert.Empty(Directory.GetFiles(explore));
            }
            finally
            {
                AppDomain.Unload(domain);
                Environment.SetEnvironmentVariable("XDG_DATA_HOME", null);
                if (Directory.Exists(profile))
                    Directory.Delete(profile, true);
            }
        }

        /// <summary>The start's steps that write to the profile (the scan's PresentationModule registers WPF views, which Mono can't load).</summary>
        private static void StartOnTheProfile()
        {
            // As the bootstrapper's scan: the database configurations, then the settings.
            var databases = new DatabaseConfigurationService();
            databases.Load(false);
            new SettingsManager(new XmlSerializationService());

            // As the shell resolves the commands; the services the plug-in keeps are not used by its constructor.
            var container = new UnityContainer();
            container.RegisterInstance<IStringService>(new LocalisedResourceService());
            container.RegisterInstance<IBusyWindowIndicator>(null);
            container.RegisterInstance<ITestRepositoryProvider>(null);
            container.RegisterInstance(typeof(IAnalysisPrintModule), "TestExplorerModule", null, new ContainerControlledLifetimeManager());
            container.RegisterInstance<IModalDialogService>(null);
            new CombinedReportPlugin(container);

            // The settings view saves the configurations it shows.
            databases.Save();
        }

        private static void FirstLaunchReset()
        {
            typeof(AnalysisBootstrapper).GetMethod("DeleteTheExistingGlobalSettingsFile", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(new AnalysisBootstrapper(), null);
        }

        [Fact]
        public void ViewsAreResolvedUnderTheNamesTheyAreRegisteredBy()
        {
            // The registrations name WPF views, which Mono can't load: the names are read from their code.
            var registered = Strings(typeof(PresentationModule), "RegisterServices", "RegisterMoreServices");
            Assert.Contains(ViewNames.TestInformationView, registered);
            Assert.Contains(ViewNames.EnvironmentalDashboardView, registered);
            Assert.NotEmpty(Strings(typeof(EnvironmentalMaterialTempViewModel), "AddMaterialTemperatureViews").Intersect(registered));
        }

        /// <summary>The string constants a method loads (ldstr).</summary>
        private static List<string> Strings(Type type, params string[] methods)
        {
            var strings = new List<string>();
            foreach (var method in methods.Select(m => type.GetMethod(m, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance)))
            {
                byte[] il = method.GetMethodBody().GetILAsByteArray();
                for (int i = 0; i + 4 < il.Length; i++)
                {
                    if (il[i] == 0x72 && il[i + 4] == 0x70)
                        strings.Add(method.Module.ResolveString(BitConverter.ToInt32(il, i + 1)));
                }
            }

            return strings;
        }

        [Fact]
        public void FirstStartOpensAFileAndSettingsSelectMongo()
        {
            string dir = Path.Combine(Path.GetTempPath(), "AnalysisApp.Tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                // No stored configuration: `-open file` goes through the default configuration's repository.
                ApiHost.Create(dir);
                Assert.Equal(new[] { "ATA" }, ApiHost.Sample(dir).TestDoc.Channels.Keys);

                // The settings view saves the configuration it selects; the repository follows it.
                var databases = ApiHost.Container.Resolve<IDatabaseConfigurationService>();
                databases.Current = new TestRepositoryConfig { ShortName = "Lab", DatabaseType = typeof(MongoRepository).FullName };
                databases.Save(true);
                Assert.IsType<MongoRepository>(ApiHost.Container.Resolve<ITestRepositoryProvider>().Current);
            }
            finally
            {
                File.Delete(Path.Combine(ApiHost.Base, DatabaseConfigurationService.ConfigurationPath));
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void UpdateCheckSettingsFallBackWhereTheProductKeyIsMissing()
        {
            // No Meltazo key in this user's registry (a machine the installer never ran on).
            var storage = new RegistryStorage();

            Assert.Equal(DateTime.Today, storage.SoftwareVersionCheckDate);
            Assert.Equal(string.Empty, storage.NoCheckForVersion);
        }

        [Fact]
        public void UpdateCheckDateIsStoredWhereTheProductKeyIsMissing()
        {
            var storage = new RegistryStorage();
            try
            {
                storage.SoftwareVersionCheckDate = DateTime.Today.AddDays(7);

                Assert.Equal(DateTime.Today.AddDays(7), storage.SoftwareVersionCheckDate);
            }
            finally
            {
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(@"Software\Meltazo plc", false);
            }
        }

        [Fact]
        public void ShippedConfigRegistersWhatTheViewsAndModulesResolve()
        {
            var container = ApiHost.ConfiguredContainer();

            Assert.NotNull(container.Resolve<IUnitService>().FindUnit("metres", "UT_LENGTH"));
            Assert.Same(container.Resolve<IUnitService>(), container.Resolve<IUnitService>());
            Assert.NotNull(container.Resolve<IXmlSerializationService>());
            Assert.NotNull(container.Resolve<IXmlSortAnalysisSerializationService>());
            Assert.NotNull(container.Resolve<IRegistryStorage>());
            Assert.NotNull(container.Resolve<ICheckForSoftwareUpdatesService>());

            // The file dialogs are WPF classes and the machine repository reads the entry assembly's folder:
            // registered, but not built under the test host.
            var mapped = container.Registrations.ToDictionary(r => r.RegisteredType, r => r.MappedToType);
            Assert.Equal("FileMachineRepository", mapped[typeof(IMachineRepository)].Name);
            Assert.Equal("OpenFileDialogService", mapped[typeof(IOpenFileDialogService)].Name);
            Assert.Equal("SaveFileDialogService", mapped[typeof(ISaveFileDialogService)].Name);
        }
    }
}
