using System;
using System.Linq;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// An implementation of <see cref="ITestRepositoryProvider"/> based on the Unity container.
    /// </summary>
    public class TestRepositoryProvider : ITestRepositoryProvider
    {
        #region Fields

        private readonly IUnityContainer m_container;

        /// <summary>
        /// The resolved TestResults Repositories.
        /// </summary>
        private readonly System.Collections.Generic.IEnumerable<ITestRepository> m_availableRespositories;

        /// <summary>
        /// Instance of a database configuration.
        /// </summary>
        private readonly IDatabaseConfigurationService m_databaseConfigurationService;

        #endregion

        #region Events

        /// <summary>
        /// Publishes notifications whenever the test results database changes.
        /// </summary>
        /// <seealso cref="System.EventHandler"/>
        public event EventHandler CurrentChanged = delegate { };

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="TestRepositoryProvider" /> class.
        /// </summary>
        /// <param name="container">The Unity container used to resolve ITestResultsRespository classes.</param>
        /// <exception cref="System.ArgumentNullException">
        /// </exception>
        public TestRepositoryProvider(IUnityContainer container)
        {
            // Check we have visible dependencies.
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(container, "container");

            // Initialise instance.
            m_container = container;
            // The event aggregator is resolved here only so that the container creates it; the
            // result is not kept.
            container.Resolve<IEventAggregator>(); // Create the event aggregator.

            // Get all the available implementations of ITestResultRepository
            m_availableRespositories = container.ResolveAll<ITestRepository>();

            // Get the Database configuration settings.
            m_databaseConfigurationService = container.Resolve<IDatabaseConfigurationService>();

            // Subscribe to the CurrentChanged event of the DatabaseConfigurationService
            m_databaseConfigurationService.CurrentChanged += (DatabaseConfigurationService_CurrentChanged);

            // Choose an implementation of ITestResultRepository
            this.ResolveITestRepositoryElement();
        }

        /// <summary>
        /// Handles the CurrentChanged event of the DatabaseConfigurationService control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
        private void DatabaseConfigurationService_CurrentChanged(object sender, EventArgs e)
        {
            this.ResolveITestRepositoryElement();

            // Current is switched before subscribers are told, so handlers always see the new
            // repository.
            this.CurrentChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Resolves the ITestRepository object.
        /// </summary>
        private void ResolveITestRepositoryElement()
        {
            // With one registration, the default unnamed resolve is used; with several, the
            // configured database type is used as the registration name.
            if (m_availableRespositories.Count() > 1)
            {
                if (m_databaseConfigurationService != null)
                {
                    // An empty database type leaves Current unchanged, which means it stays null
                    // on the first call.
                    if (!string.IsNullOrEmpty(m_databaseConfigurationService.Current.DatabaseType))
                    {
                        // DatabaseType has to match a named ITestRepository registration exactly,
                        // or Resolve throws.
                        this.Current = m_container.Resolve<ITestRepository>(m_databaseConfigurationService.Current.DatabaseType);
                    }
                }
                else
                {
                    this.Current = m_container.Resolve<ITestRepository>("Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.MongoRepository");
                }
            }
            else
            {
                this.Current = m_container.Resolve<ITestRepository>();
            }
        }

        /// <summary>
        /// Gets the current <see cref="ITestRepository"/>.
        /// </summary>
        /// <value>The current.</value>
        public ITestRepository Current { get; private set; }
    }
}
