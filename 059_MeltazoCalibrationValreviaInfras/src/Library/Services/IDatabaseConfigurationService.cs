using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// Defines the functions of the database configuration data service
    /// </summary>
    public interface IDatabaseConfigurationService
    {
        /// <summary>
        /// Raised after Current is replaced.
        /// </summary>
        event EventHandler CurrentChanged;

        /// <summary>
        /// All configurations that are known. Ids are expected to be unique, because AddConfig
        /// throws on a duplicate.
        /// </summary>
        List<TestRepositoryConfig> AvailableConfigs { get; set; }

        /// <summary>
        /// Configuration now in use; changing it raises CurrentChanged.
        /// </summary>
        TestRepositoryConfig Current { get; set; }

        /// <summary>
        ///     Adds a new, unique configuration to the list of available configs.
        /// </summary>
        /// <param name="newConfig">A repository configuration.</param>
        /// <exception cref="InvalidOperationException">Thrown if the supplied Id already exists in the list of existing configurations.
        /// </exception>
        void AddConfig(TestRepositoryConfig newConfig);

        /// <summary>
        ///     Removes a specific configuration.
        /// </summary>
        /// <param name="id">Identifier of the configuration.</param>
        void Remove(Guid id);

        /// <summary>
        ///     Updates an existing configuration with a new configuration.
        /// </summary>
        /// <param name="id">Identifier of configuration to be replaced.</param>
        /// <param name="newConfig">Configuration object.</param>
        /// <exception cref="KeyNotFoundException">
        ///     Thrown if the id does not exist in the list of existing configurations.
        /// </exception>
        void Update(Guid id, TestRepositoryConfig newConfig);

        /// <summary>
        ///     Removes all configurations.
        /// </summary>
        void RemoveAll();

        /// <summary>
        ///     Controls the loading of configurations.
        /// </summary>
        void Load(bool isUsingLocalFile);

        /// <summary>
        /// Persists the configurations. Pass true when the database repository itself has changed.
        /// </summary>
        void Save(bool isDataBaseRepoChanged = false);
    }
}
