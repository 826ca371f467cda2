using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    /// <summary>
    /// "Serves as a central point for all the modules to interact with each other"
    /// </summary>
    /// <remarks>
    /// Thought is to use this to remove the reliance on a concrete implementation of the database in the analysis modules
    /// </remarks>
    public interface IModulesCatalogue
    {
        /// <summary>
        /// Loaded modules, keyed by module Id.
        /// </summary>
        IDictionary<Guid,IAnalysisModule> Modules { get; }

        /// <summary>
        /// Adds an Analyis module to dictionary of existing modules
        /// </summary>
        /// <param name="module"></param>
        void AddModule(IAnalysisModule module);
    }
}
