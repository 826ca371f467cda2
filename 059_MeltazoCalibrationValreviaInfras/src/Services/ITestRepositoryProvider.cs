using System;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    /// <summary>
    /// Gives the active test repository. Subscribe to CurrentChanged, since the repository can be
    /// swapped at run time.
    /// </summary>
    public interface ITestRepositoryProvider
    {
        /// <summary>
        /// Raised when Current is replaced.
        /// </summary>
        event EventHandler CurrentChanged;
        /// <summary>
        /// Provides access to the current test repository
        /// </summary>
        ITestRepository Current { get; }
    }
}
