/*
 * Sets up the Unity container for the XM60 by running the shared base registrations and then
 * mapping device, connector, laser system, test runner, navigation, view-model and service types
 * to their XM60 classes. Most mappings use ContainerControlledLifetimeManager, so each resolves to
 * one shared instance per container. The trigger-mode and target-sequence selectors are built
 * fresh on each resolve. The packet-logging setting picks which connector class the session uses.
 */
namespace Meltazo.Calibration.Jalvifen
{
  using System.Diagnostics.CodeAnalysis;
  using Api;
  using Devices.XC;
  using Devices.XM;
  using Devices.XM.RollTuning;
  using Jalvifen.Models.XM60;
  using Microsoft.Practices.Prism.PubSubEvents;
  using Microsoft.Practices.Unity;
  using Models;
  using Models.Navigation;
  using Models.TestRunner;
  using Services;
  using ViewModels.XM60;
  using Properties;
  using Views.XM60;

  /// <summary>
  /// Describes the cross player container registration details for the XM60.
  /// </summary>
  public class XM60ContainerRegistration : ContainerRegistration
  {
    /// <summary>
    /// Used to register all common types that will be used in the unity container.
    /// </summary>
    /// <param name="container">The unity container registrations will be done in.</param>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
    public override void RegisterTypes(IUnityContainer container)
    {
      // Base registrations run first, so any later mapping here for the same type replaces the
      // base one.
      base.RegisterTypes(container);

      container.RegisterType<IXCConnector, XC80Connector>(new ContainerControlledLifetimeManager());
      container.RegisterType<IDeviceService<IXM60Device>, XM60Service>(new ContainerControlledLifetimeManager());
      container.RegisterType<IPerformSelfTuning, SelfTuning>(new ContainerControlledLifetimeManager());
      // The setting is read only while registering; changing it later has no effect until
      // RegisterTypes runs again.
      if (Settings.Default.LogPackets)
      {
        container.RegisterType<IXM60Connector, XM60RecordingConnector>(new ContainerControlledLifetimeManager());
      }
      else
      {
        container.RegisterType<IXM60Connector, XM60Connector>(new ContainerControlledLifetimeManager());
      }

      container.RegisterType<IXM60Device, XM60Device>(new ContainerControlledLifetimeManager());
      // IXM60LaserSystem and ILaserSystem are registered separately; the lifetime is kept on
      // XM60LaserSystem, so they resolve to the one XM60LaserSystem instance.
      container.RegisterType<IXM60LaserSystem, XM60LaserSystem>(new ContainerControlledLifetimeManager());
      container.RegisterType<XM60ViewModel>(new ContainerControlledLifetimeManager());
      container.RegisterType<ILaserSystem, XM60LaserSystem>(new ContainerControlledLifetimeManager());
      container.RegisterType<ITestRunnerFactory, XM60TestRunnerFactory>(new ContainerControlledLifetimeManager());
      container.RegisterType<IDisplaySignDetectionProgressViewModel, DisplaySignDetectionProgressViewModel>(new ContainerControlledLifetimeManager());
      // No lifetime manager is given, so Unity creates a new selector each time one is resolved.
      container.RegisterType<TriggerModeSelectorBase, XM60TriggerModeSelector>();
      container.RegisterType<TargetSequenceSelectorBase, XM60TargetSequenceKindSelector>();
      container.RegisterType<Data.TestSummaryBrowser, Data.XM60TestSummaryBrowser>(new ContainerControlledLifetimeManager());
      container.RegisterType<XM60AlignmentViewModel>(new ContainerControlledLifetimeManager());
      // BaseNavigationHelper and INavigate both map to XM60NavigationHelper, and the lifetime is
      // tied to that class, so both resolve to one helper object.
      container.RegisterType<BaseNavigationHelper, XM60NavigationHelper>(new ContainerControlledLifetimeManager());
      container.RegisterType<INavigate, XM60NavigationHelper>(new ContainerControlledLifetimeManager());
      container.RegisterType<IEnvironmentLoggingService, XM60EnvironmentLoggingService>(new ContainerControlledLifetimeManager());

      // Unity resolves each typeof argument from the container when HotkeyService is first
      // requested, so all four types must be resolvable by then. The literal false is passed
      // straight to the constructor.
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
