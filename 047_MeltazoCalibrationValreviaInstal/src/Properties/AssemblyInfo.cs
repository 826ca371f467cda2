using System.Runtime.CompilerServices;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper;

// Burn's managed host (BootstrapperCore.config names this assembly) creates the class named here.
[assembly: BootstrapperApplication(typeof(BootstrapperApp))]
[assembly: InternalsVisibleTo("CustomMBA")]
[assembly: InternalsVisibleTo("Installer.Tests")]
