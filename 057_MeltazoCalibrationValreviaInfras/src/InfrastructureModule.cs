/*
 * Registers shared services in the Unity container when the Prism module is initialised: the
 * single localised resource service as IStringService, and a TestRepositoryProvider built over
 * that same container.
 */
#region

using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library
{
    public class InfrastructureModule : Microsoft.Practices.Prism.Modularity.IModule
    {
        private readonly IUnityContainer m_container;
        private readonly LocalisedResourceService m_localisedResourceService;
        private ITestRepositoryProvider m_repositoryProvider;

        public InfrastructureModule(IUnityContainer container)
        {
            // Throws at construction when no container is passed, because Initialize relies on it.
            Guard.ArgumentNotNull(container, "container");
            m_container = container;
            m_localisedResourceService = LocalisedResourceService.Instance;
        }

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        public void Initialize()
        {
            m_container.RegisterInstance<IStringService>(m_localisedResourceService);
            
            m_repositoryProvider = new TestRepositoryProvider(m_container);
            // The generic type is inferred from the field, so the provider is registered as
            // ITestRepositoryProvider.
            m_container.RegisterInstance(m_repositoryProvider);
        }
    }
}
