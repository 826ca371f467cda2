namespace Meltazo.Calibration.Jalvifen.Services
{
    using System.Diagnostics.CodeAnalysis;
    using Meltazo.Calibration.Jalvifen.Models;

    /// <summary>
    /// Represents the calibration system.
    /// </summary>
    public interface ILonsbroughService
    {
        /// <summary>
        /// gets a value indicating whether calibration is installed.
        /// </summary>
        bool IsInstalled { get; }

        /// <summary>
        /// Opens a test document within the calibration software.
        /// </summary>
        /// <param name="document">The test document.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1", Justification = "The parameter cannot be null")]
        void OpenTestDocument(TestDocument document);
    }
}
