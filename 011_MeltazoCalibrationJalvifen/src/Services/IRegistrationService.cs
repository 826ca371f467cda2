namespace Meltazo.Calibration.Jalvifen.Services
{
    // shared project
    using System.Diagnostics.CodeAnalysis;
    using System.Threading.Tasks;

    /// <summary>
    /// Describes the interface for product registration.
    /// </summary>
    public interface IRegistrationService
    {
        /// <summary>
        /// Asynchronously registers product.
        /// </summary>
        /// <param name="registration">User Registration information.</param>
        /// <returns>The Processed registration state.</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Parameter is validated in service.")]
        Task<bool> RegisterProductAsync(UserRegistration registration);
    }
}
