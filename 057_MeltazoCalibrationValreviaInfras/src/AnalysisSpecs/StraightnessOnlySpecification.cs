/*
 * Requires a single input's selected channel to be named ATB or ATC, and carries a standard name
 * given at construction for its display name. With null Inputs, no inputs or several inputs it
 * reports Satisfied, like the other specifications.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs
{
    /// <summary>
    /// Mirror of StraightnessNotAllowedSpecification: a single input passes only when its channel is
    /// "ATB" or "ATC".
    /// </summary>
    public class StraightnessOnlySpecification : IAnalysisSpecification
    {
        /// <summary>
        /// This holds the caller's standard name unchanged; it is used only to fill the
        /// SpecStraightness resource text in Name.
        /// </summary>
        private string m_standardName;

        public StraightnessOnlySpecification(string standardName)
        {
            m_standardName = standardName;
        }

        public IList<AnalysisInput> Inputs { get; set; }

        public string Name
        {
            get
            {
                return string.Format(LocalisedResourceService.Instance.GetString("SpecStraightness"), m_standardName);
            }
        }

        public SpecificationConformance IsStatisfied()
        {
            // Starting at Satisfied means only the single-input branch below can turn the result
            // into Error.
            SpecificationConformance conformance = SpecificationConformance.Satisfied;
            // specification not applied for > 1 inputs
            if (Inputs != null && Inputs.Count == 1)
            {
                // Both inequalities must hold for an Error: a channel named "ATB" makes the first
                // one false and passes, while "XYZ" makes both true and fails.
                if (Inputs[0].Test.Channels[Inputs[0].ChannelName].Name != "ATB" && Inputs[0].Test.Channels[Inputs[0].ChannelName].Name != "ATC")
                {
                    conformance = SpecificationConformance.Error;
                }
            }
            return conformance;
        }
    }
}
