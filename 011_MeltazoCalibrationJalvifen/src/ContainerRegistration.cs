/*
 * Maps the application's interfaces and classes to implementations in a Unity container, as a base
 * that each product variant can extend through its virtual members. Bootstrapper calls
 * RegisterTypes while configuring the container and ResolveServices while creating the shell, so
 * every mapping exists before ResolveServices runs. A registration given a
 * ContainerControlledLifetimeManager yields one instance per container, built on first resolve and
 * then shared. One without it builds a fresh object on every resolve or injection.
 */
using Microsoft.Practices.Unity;
using Meltazo.Calibration.CheckForUpdatesService;
using Meltazo.Calibration.Jalvifen.Data;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.Navigation;
using Meltazo.Calibration.Jalvifen.Models.XL;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using Meltazo.Calibration.Jalvifen.Views.Styles;
using Meltazo.Calibration.UnitService;
using Meltazo.Calibration.UnitService.Interface;
using System.Diagnostics.CodeAnalysis;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Devices.XC;
using Meltazo.Calibration.Devices.XL;
using Meltazo.IO;
using Meltazo.IO.Usb;
using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen
{
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public abstract class ContainerRegistration
    {
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public virtual void RegisterTypes(IUnityContainer container)
        {
            // These have no lifetime manager, so each resolve or injection of ITimer, IDelay or
            // IShowBusy creates a new object.
            container.RegisterType<ITimer, RealTimer>();
            container.RegisterType<IDelay, RealDelay>();
            container.RegisterType<IShowBusy, ShowBusyService>();
            // RegisterInstance keeps this existing object, so every consumer of IReactor receives
            // ReactorSingleton.Instance instead of an object the container builds.
            container.RegisterInstance<IReactor>(ReactorSingleton.Instance);
            container.RegisterType<IThemeHandler, ThemeHandler>(new ContainerControlledLifetimeManager());
            container.RegisterType<ICheckForSoftwareUpdatesService, CheckForSoftwareUpdatesService>();
            container.RegisterType<IRegistrationService, RegistrationService>(new ContainerControlledLifetimeManager());
            // Commands and view models registered as singletons are shared by all consumers, so
            // state held in them is seen by every view or service that resolves them.
            container.RegisterType<ModifySettingsCommand>(new ContainerControlledLifetimeManager());
            container.RegisterType<ApplicationViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<MainWindow>(new ContainerControlledLifetimeManager());
            container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            container.RegisterType<IUnitService, XmlUnitService>(new ContainerControlledLifetimeManager());
            // Resolving during registration builds UnitServiceAgent right now, so anything it
            // depends on must already be mapped at this point. Registering the result as an
            // instance then makes that object the one every later resolve returns.
            container.RegisterInstance<UnitServiceAgent>(container.Resolve<UnitServiceAgent>());
            // InjectionConstructor makes Unity call the constructor that takes one argument and
            // pass it Settings.Default.MongoRepositoryName, which is read once, here at
            // registration.
            container.RegisterType<ITestDocumentRepository, MongoRepository>(new ContainerControlledLifetimeManager(), new InjectionConstructor(Settings.Default.MongoRepositoryName));
            container.RegisterType<IXCDevice, XCDevice>(new ContainerControlledLifetimeManager());

            // Resolving the base class BasePipeFactory yields the shared PipeFactory.
            container.RegisterType<BasePipeFactory, PipeFactory>(new ContainerControlledLifetimeManager());

            container.RegisterType<CompensationPolicyService>(new ContainerControlledLifetimeManager());
            container.RegisterType<DefineTestNavigationHelper>(new ContainerControlledLifetimeManager());

            container.RegisterType<SoftwareUpdatesViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<DataCaptureViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<ILonsbroughService, LonsbroughService>(new ContainerControlledLifetimeManager());
            container.RegisterType<MachineInformationViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<TestInfoViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<EditTargetsViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<TestMethodSelectionViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<LandingScreenViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<IXL80TriggerFactory, XL80TriggerFactory>(new ContainerControlledLifetimeManager());
            container.RegisterType<DroViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<IPartProgramGenerator, TamhiniPartProgramGenerator>(new ContainerControlledLifetimeManager());

            // Each closed IDeviceService<T> is a separate key: IDeviceService<IXLDevice> maps to
            // XLDeviceService here and IDeviceService<IXCDevice> maps to WeatherStationService
            // below, each with its own singleton.
            container.RegisterType<IDeviceService<IXLDevice>, XLDeviceService>(new ContainerControlledLifetimeManager());

            container.RegisterType<IDeviceService<IXCDevice>, WeatherStationService>(new ContainerControlledLifetimeManager());

            container.RegisterType<ITestDocumentService, TestDocumentService>(new ContainerControlledLifetimeManager());
            // InteractionService and LocalizedResourceService have no lifetime manager, so unlike
            // their neighbours a new one is built on each resolve.
            container.RegisterType<IInteractionService, InteractionService>();
            container.RegisterType<ILocalizedResourceService, LocalizedResourceService>();
            container.RegisterType<TestMethodViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<PartProgramViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<ModifySettingsViewModel>(new ContainerControlledLifetimeManager());
            container.RegisterType<ISoftwareInformationService, SoftwareInformationService>(new ContainerControlledLifetimeManager());
            container.RegisterType<SaveTestMethodCommand>(new ContainerControlledLifetimeManager());
            container.RegisterType<StartTestCommand>(new ContainerControlledLifetimeManager());
            container.RegisterType<EditTargetsCommand>(new ContainerControlledLifetimeManager());
            container.RegisterType<GeneratePartProgramCommand>(new ContainerControlledLifetimeManager());
            container.RegisterType<CanNavigateBetweenTestLayoutNodesCommand>(new ContainerControlledLifetimeManager());
            container.RegisterType<CanNavigateToCaptureCommand>(new ContainerControlledLifetimeManager());
            container.RegisterType<CanNavigateToAlignCommand>(new ContainerControlledLifetimeManager());
            container.RegisterType<InitializePartProgramGeneratorCommand>(new ContainerControlledLifetimeManager());
            container.RegisterType<IMouseTriggerHandler, MouseTriggerHandler>(new ContainerControlledLifetimeManager());
            container.RegisterType<LayoutViewModel>(new ContainerControlledLifetimeManager());
        }

        public virtual void ResolveServices(IUnityContainer container)
        {
            // Resolve is called only for its side effect of constructing HotkeyService, and the
            // returned object is not kept. RegisterTypes has no mapping for it, so Unity builds
            // the concrete class and by default makes a new one on each such call.
            container.Resolve<HotkeyService>();
        }
    }

}
