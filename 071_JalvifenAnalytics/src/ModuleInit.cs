/*
 * Wires analytics into the application as a Prism module. The constructor makes sure a monitor
 * factory is registered. Initialize then builds and registers the monitor, replaces the
 * container's test-runner factory and, when present, its XM60 laser system with tracking wrappers,
 * starts the monitor, and installs an exception manager that reports exceptions to it. Initialize
 * depends on the container already holding the ITestRunnerFactory and ExceptionManager it wraps.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using EQATEC.Analytics.Monitor;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Jalvifen.Models.TestRunner;
using Meltazo.Calibration.Jalvifen.Models.XM60;

namespace Jalvifen.Analytics
{
    public class ModuleInit : IModule
    {
        private const string XM60Switch = "/xm60";
        private readonly IUnityContainer m_container;
        private IAnalyticsMonitor m_monitor;

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public ModuleInit(IUnityContainer container)
        {
            if (container == null)
            {
                throw new ArgumentNullException("container");
            }

            m_container = container;

            // A factory registered before this module is constructed is kept; otherwise the
            // default is added as a container-wide singleton.
            if (!m_container.IsRegistered<IAnalyticsMonitorFactory>())
            {
                m_container.RegisterType<IAnalyticsMonitorFactory, MeltazoAnalyticsMonitorFactory>(new ContainerControlledLifetimeManager());
            }
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public void Initialize()
        {
            IAnalyticsMonitorFactory monitorFactory = m_container.Resolve<IAnalyticsMonitorFactory>();
            IAnalyticsMonitorSettings settings = AnalyticsMonitorFactory.CreateSettings("YOUR_EQATEC_PRODUCT_ID");
            // Test mode is on only when the user's domain name contains "MELTAZO", compared
            // case-insensitively.
            settings.TestMode = Regex.IsMatch(Environment.UserDomainName, "MELTAZO", RegexOptions.IgnoreCase);

            m_monitor = monitorFactory.CreateMonitor(settings);
            m_container.RegisterInstance<IAnalyticsMonitor>(m_monitor);

            // The monitor must be registered first, because resolving the wrapper injects it along
            // with the ITestRunnerFactory still registered at this point; the new instance then
            // overwrites that registration.
            var tr = m_container.Resolve<MonitorTestRunnerFactory>();
            m_container.RegisterInstance<ITestRunnerFactory>(tr);

            // Wrapping happens only when some IXM60LaserSystem registration exists, since the
            // wrapper's constructor needs one to inject.
            if (m_container.Registrations.Count(x => x.RegisteredType == typeof (IXM60LaserSystem)) > 0)
            {
                var xm = m_container.Resolve<MonitorXM60LaserSystem>();
                m_container.RegisterInstance<IXM60LaserSystem>(xm);
            }

            m_monitor.Start();

            var defaultExceptionManager = m_container.Resolve<ExceptionManager>();

            var globalExceptionPolicy = new List<ExceptionPolicyEntry>
            {
                new ExceptionPolicyEntry(
                        typeof(Exception),
                        PostHandlingAction.None,
                        new IExceptionHandler[] {new MonitorExceptionHandler(m_monitor)}
                )
            };

            // The new manager keeps every policy of the resolved one and adds one that maps
            // System.Exception, and so any derived type, to the tracking handler with
            // PostHandlingAction.None.
            var exceptionManagerWithMonitor = new ExceptionManager(
                            new List<ExceptionPolicyDefinition>(defaultExceptionManager.Policies)
                            {
                                new ExceptionPolicyDefinition("Monitor Policy", globalExceptionPolicy)
                            });

            m_container.RegisterInstance<ExceptionManager>(exceptionManagerWithMonitor);
            // Passing false lets this call replace a manager already set on ExceptionPolicy
            // instead of throwing.
            ExceptionPolicy.SetExceptionManager(exceptionManagerWithMonitor, false);
        }

        public static bool IsXM60Version()
        {
            string[] commandLineArgs = Environment.GetCommandLineArgs();
            foreach (string commandLineArg in commandLineArgs)
            {
                // Exact, case-sensitive comparison: "/xm60" matches, but "/XM60" or "-xm60" do
                // not.
                if (string.CompareOrdinal(commandLineArg, XM60Switch) == 0)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
