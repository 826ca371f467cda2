using System;
using System.Linq;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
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
