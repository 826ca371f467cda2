using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    /// <summary>
    /// Indicates that an analysis service may return the list of feature categories.
    /// </summary>
    public interface ISupportFeatureBrowsing
    {
        /// <summary>
        /// Names of the feature categories the analysis can browse.
        /// </summary>
        IList<string> AnalysisFeatureList { get; }
    }
}
