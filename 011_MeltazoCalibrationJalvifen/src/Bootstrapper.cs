/*
 * Starts the Prism application on a Unity container and picks one of three registration sets from
 * the command line. The constructor chooses the set before the base bootstrapper runs.
 * ConfigureContainer then adds that set's mappings on top of Prism's defaults. CreateShell
 * resolves the main window, makes it the application's main window, lets the set resolve its
 * startup services and shows it. Modules come from a XAML catalog embedded in this assembly.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Windows;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.UnityExtensions;
using Microsoft.Practices.Unity;

namespace Meltazo.Calibration.Jalvifen
{
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    class Bootstrapper : UnityBootstrapper
    {
        public Bootstrapper()
        {
            // The "/lite" test comes first, so passing both switches selects
            // XL30ContainerRegistration; with neither switch, XL80ContainerRegistration is used.
            if(IsLiteVersion())
                m_containerRegistration = new XL30ContainerRegistration();
            else if (IsXM60Version())
                m_containerRegistration = new XM60ContainerRegistration();
            else
                m_containerRegistration = new XL80ContainerRegistration();
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        protected override DependencyObject CreateShell()
        {
            // MainWindow is registered as a container singleton, so later resolutions return this
            // same window.
            var shell = Container.Resolve<MainWindow>();
            Application.Current.MainWindow = shell;
            // Runs after the window becomes Application.Current.MainWindow and before it is shown.
            m_containerRegistration.ResolveServices(Container);
            shell.Show();
            return shell;
        }

        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        protected override void ConfigureContainer()
        {
            base.ConfigureContainer();
            // Comes after the base call, so a mapping here for a type Prism already registered
            // replaces the default one.
            m_containerRegistration.RegisterTypes(Container);
        }

        public static bool IsXM60Version()
        {
            foreach (var arg in Environment.GetCommandLineArgs())
            {
                // The whole argument must match exactly and case matters, so "/XM60" or "-xm60"
                // does not count.
                if (string.CompareOrdinal(arg, XM60Switch) == 0)
                {
                    return true;
                }
            }
            return false;
        }

        public static bool IsLiteVersion()
        {
            foreach (var arg in Environment.GetCommandLineArgs())
            {
                if (string.CompareOrdinal(arg, LiteSwitch) == 0)
                {
                    return true;
                }
            }
            return false;
        }

        protected override IModuleCatalog CreateModuleCatalog()
        {
            // This relative pack URI names ModuleCatalog.xaml, compiled as a resource into this
            // assembly, and is built from the assembly's simple name.
            var catalogFromXaml = 
                ModuleCatalog.CreateFromXaml(new Uri("/" + Assembly.GetExecutingAssembly().GetName().Name + ";component/ModuleCatalog.xaml", UriKind.Relative));

            IModuleCatalog moduleCatalog = new ModuleCatalog();

            foreach (var module in catalogFromXaml.Modules)
                moduleCatalog.AddModule(module);

            return moduleCatalog;
        }

        private const string XM60Switch = "/xm60";
        private const string LiteSwitch = "/lite";
        private ContainerRegistration m_containerRegistration;
    }
}
