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
  /// Describes the cross player container registration details for the XL80.
  /// </summary>
  public class XL80ContainerRegistration : ContainerRegistration
  {
    /// <summary>
    /// Used to register all common types that will be used in the unity container.
    /// </summary>
    /// <param name="container">The unity container registrations will be done in.</param>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
    public override void RegisterTypes(IUnityContainer container)
    {
      // Runs before the XL80 mappings so any base mapping for the same type is replaced by the one
      // registered below.
      base.RegisterTypes(container);

      container.RegisterType<MonitorXLViewModel>(new ContainerControlledLifetimeManager());
      container.RegisterType<IXCConnector, XC80Connector>(new ContainerControlledLifetimeManager());
      container.RegisterType<ILaserSystem, XLLaserSystem>(new ContainerControlledLifetimeManager());
      // The lifetime is kept on XLLaserSystem, so ILaserSystem and IXLLaserSystem resolve to the
      // one XLLaserSystem object.
      container.RegisterType<IXLLaserSystem, XLLaserSystem>(new ContainerControlledLifetimeManager());
      container.RegisterType<ITestRunnerFactory, XL80TestRunnerFactory>(new ContainerControlledLifetimeManager());
      // Selectors are registered without a lifetime manager and are created anew on every resolve.
      container.RegisterType<TriggerModeSelectorBase, XL80TriggerModeSelector>();
      container.RegisterType<TargetSequenceSelectorBase, XL80TargetSequenceKindSelector>();
      container.RegisterType<MonitorXC80ViewModel>(new ContainerControlledLifetimeManager());
      container.RegisterType<IXLDevicePathEnumerator, XL80DevicePathEnumerator>(new ContainerControlledLifetimeManager());
      container.RegisterType<IXLConnector, XL80Connector>(new ContainerControlledLifetimeManager());
      // Registering the concrete type with a lifetime manager makes the base browser a singleton
      // instead of a per-resolve object.
      container.RegisterType<TestSummaryBrowser>(new ContainerControlledLifetimeManager());
      container.RegisterType<BaseNavigationHelper, XLNavigationHelper>(new ContainerControlledLifetimeManager());
      container.RegisterType<INavigate, XLNavigationHelper>(new ContainerControlledLifetimeManager());
      container.RegisterType<IEnvironmentLoggingService, EnvironmentLoggingService>(new ContainerControlledLifetimeManager());

      // False is passed as the last constructor argument, unlike the XL-30; the remaining
      // arguments are resolved by type from the container.
      container.RegisterType<HotkeyService>(new ContainerControlledLifetimeManager(),
        new InjectionConstructor(
          typeof(MainWindow),
          typeof(IEventAggregator),
          typeof(ILocalizedResourceService),
          typeof(IInteractionService),
          false));
    }
  }
}
