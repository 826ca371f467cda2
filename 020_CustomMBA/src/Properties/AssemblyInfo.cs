using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

// Burn's managed host (BootstrapperCore.config names this assembly) creates the class named here.
[assembly: BootstrapperApplication(typeof(CustomMBA.CustomBA))]
