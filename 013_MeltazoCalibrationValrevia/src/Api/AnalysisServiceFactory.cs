using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.Exceptions;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.Resources;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Persistence.Repositories;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Presentation.UI.Services;
using Meltazo.Calibration.UnitService.Interface;
using Microsoft.Practices.Prism.UnityExtensions;
using Microsoft.Practices.Unity;

namespace Meltazo.Calibration.Valrevia.Api
{
  public class AnalysisServiceFactory
  {
    public static UnityBootstrapper LonsbroughBootstrapper { get; set; }

    /// <summary>
    /// Create instance of AnalysisService
    /// </summary>
    /// <returns>AnalysisService instance</returns>
    public static AnalysisService Create()
    {
      // The bootstrapper is built once and shared by both factory methods, but Run is called again
      // on every Create.
      if (LonsbroughBootstrapper == null)
      {
        SetSecurityCertificates();
        LonsbroughBootstrapper = new AnalysisBootstrapper(true);
      }

      // Run the bootstrapper
      LonsbroughBootstrapper.Run();

      // Register services not registered by the bootstrapper because of UI dependencies
      // this is a bit hacky but will have to do for now

      // Register the modal dialogue service, since this is not registered in the analysis bootstrapper because
      // we cannot import the assemblies required by the Window based implementation 
      ModalDialogService service = new ModalDialogService();
      // Registered after Run, which replaces any earlier registration, so every Create call adds a
      // fresh dialog service and string service.
      LonsbroughBootstrapper.Container.RegisterInstance<IModalDialogService>(service);

      LonsbroughBootstrapper.Container.RegisterInstance<IStringService>(
          new LocalisedResourceService(), new ContainerControlledLifetimeManager());

      // New UnitService entities require this for some reason
      SettingsManager.Instance.UnitService = LonsbroughBootstrapper.Container.Resolve<IUnitService>();
      

      // The string service passed in is the LocalisedResourceService registered just above.
      return new AnalysisService(
          LonsbroughBootstrapper.Container.Resolve<ITestRepositoryProvider>(),
          LonsbroughBootstrapper.Container.ResolveAll<IAnalysisModule>(),
          LonsbroughBootstrapper.Container.Resolve<IStringService>());
    }

    public static ErrorCompensationService CreateCompensationService()
    {
      ITestRepository testRepository = null;
      if (LonsbroughBootstrapper == null)
      {
        SetSecurityCertificates();
        LonsbroughBootstrapper = new AnalysisBootstrapper(true);
      }
      LonsbroughBootstrapper.Run();


      // New UnitService entities require this for some reason
      SettingsManager.Instance.UnitService = LonsbroughBootstrapper.Container.Resolve<IUnitService>();
      
      try
      {
        // Prefers the named repository registration; if it is missing or fails to resolve, the
        // catch falls back to the default ITestRepository.
        testRepository = LonsbroughBootstrapper.Container.Resolve<ITestRepository>(
            "Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.MongoRepository");
      }
      catch
      {

        testRepository = LonsbroughBootstrapper.Container.Resolve<ITestRepository>();
      }
      IUnitService unitService = LonsbroughBootstrapper.Container.Resolve<IUnitService>();
      return new Meltazo.Calibration.Valrevia.Api.ErrorCompensationService(
          testRepository, unitService, LonsbroughBootstrapper.Container);
    }

    private static void SetSecurityCertificates()
    {
    }
  }
}
