namespace Meltazo.Calibration.Jalvifen
{
  using System.Diagnostics.CodeAnalysis;
  using Api;
  using Data;
  using Devices.XC;
  using Devices.XL;
  using Microsoft.Practices.Prism.PubSubEvents;
  using Microsoft.Practices.Unity;
  using Models;
  using Models.Navigation;
  using Models.TestRunner;
  using Services;
  using ViewModels;

  /// <summary>
  /// Describes the cross player container registration details for the XL-30.
  /// </summary>
  public class XL30ContainerRegistration : ContainerRegistration
  {
    /// <summary>
    /// Used to register all common types that will be used in the unity container.
    /// </summary>
    /// <param name="container">The unity container registrations will be done in.</param>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
    public override void RegisterTypes(IUnityContainer container)
    {
      // Base registrations run first so the model-specific registrations below replace any base
      // mapping for the same type, since Unity keeps the last mapping registered.
      base.RegisterTypes(container);

      container.RegisterType<MonitorXLViewModel>(new ContainerControlledLifetimeManager());
      container.RegisterType<IXCConnector, XC30Connector>(new ContainerControlledLifetimeManager());
      // ILaserSystem and IXLLaserSystem are mapped separately; Unity keeps the lifetime on
      // XLLaserSystem, so both interfaces resolve to the one XLLaserSystem instance.
      container.RegisterType<ILaserSystem, XLLaserSystem>(new ContainerControlledLifetimeManager());
      container.RegisterType<IXLLaserSystem, XLLaserSystem>(new ContainerControlledLifetimeManager());
      // The XL-30 reuses the XL80 test runner factory; only its connectors, selectors and device
      // path enumerator differ from the XL80 registration.
      container.RegisterType<ITestRunnerFactory, XL80TestRunnerFactory>(new ContainerControlledLifetimeManager());
      // Selectors have no lifetime manager, so each resolve builds a new instance.
      container.RegisterType<TriggerModeSelectorBase, XL30TriggerModeSelector>();
      container.RegisterType<TargetSequenceSelectorBase, XL30TargetSequenceKindSelector>();
      container.RegisterType<MonitorXC30ViewModel>(new ContainerControlledLifetimeManager());
      container.RegisterType<IXLDevicePathEnumerator, XL30DevicePathEnumerator>(new ContainerControlledLifetimeManager());
      container.RegisterType<IXLConnector, XL30Connector>(new ContainerControlledLifetimeManager());
      // Summaries are browsed through LiteTestSummaryBrowser here, while the XL80 registers
      // TestSummaryBrowser itself.
      container.RegisterType<TestSummaryBrowser, LiteTestSummaryBrowser>(new ContainerControlledLifetimeManager());
      container.RegisterType<BaseNavigationHelper, XLNavigationHelper>(new ContainerControlledLifetimeManager());
      container.RegisterType<INavigate, XLNavigationHelper>(new ContainerControlledLifetimeManager());
      container.RegisterType<IEnvironmentLoggingService, EnvironmentLoggingService>(new ContainerControlledLifetimeManager());

      // The final constructor argument is true here and false for the XL80 and XM60; the other
      // arguments are resolved from the container by type, so MainWindow must be resolvable when
      // HotkeyService is first built.
      container.RegisterType<HotkeyService>(new ContainerControlledLifetimeManager(),
        new InjectionConstructor(
          typeof(MainWindow),
          typeof(IEventAggregator),
          typeof(ILocalizedResourceService),
          typeof(IInteractionService),
          true));
    }
  }
}
