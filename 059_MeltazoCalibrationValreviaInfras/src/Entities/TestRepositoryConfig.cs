namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System;
    using Meltazo.Calibration.Valrevia.Model.Interface;

    /// <summary>
    /// Defines the global Test Repository configuration
    /// </summary>
    public class TestRepositoryConfig : IIdentifyable
    {
        /// <summary>
        /// Gets or sets the type of the database.
        /// </summary>
        public string DatabaseType { get; set; }

        /// <summary>
        /// Gets or sets a unique identifier for the configuration item.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Gets or sets the Network address or File system path of the repository.
        /// </summary>
        public string NetworkAddress { get; set; }

        /// <summary>
        /// Gets or sets the name that the user wants.
        /// </summary>
        public string ShortName { get; set; }

        /// <summary>
        /// Gets or sets the port that wants for the network address. Applicable only to Network addresses.
        /// </summary>
        public string PortNumber { get; set; }
    }
}
