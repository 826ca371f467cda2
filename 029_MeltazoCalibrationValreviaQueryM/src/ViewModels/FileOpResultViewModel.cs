namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// A simple viewmodel for file operations results.
    /// </summary>
    [ExcludeFromCodeCoverage]
    public class FileOpResultViewModel
    {
        /// <summary>
        /// Gets or sets the description of the operation.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Gets or sets the name of the operation.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the status message.
        /// </summary>
        public string Status { get; set; }
    }
}
