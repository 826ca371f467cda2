using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    /// <summary>
    /// Stores the all settings that the user wants to persist.
    /// </summary>
    [Serializable]
    public class SortAnalysisModel
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SortAnalysisModel"/> class.
        /// </summary>
        public SortAnalysisModel()
        {
            AnalysisGroups = new List<AnalysisGroupInfo>();
        }

        /// <summary>
        /// Gets or sets a collection of analysis groups to be viewable on Analysis page.
        /// </summary>
        public List<AnalysisGroupInfo> AnalysisGroups { get; set; }
    }
}
