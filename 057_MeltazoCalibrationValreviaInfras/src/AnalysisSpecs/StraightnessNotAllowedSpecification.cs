/*
 * Blocks the analysis of a single input when the channel chosen by that input's ChannelName is
 * named ATB or ATC. StraightnessOnlySpecification applies the opposite test.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs
{
    /// <summary>
    /// A single input fails when its selected channel is named "ATB" or "ATC" (straightness).
    /// </summary>
    public class StraightnessNotAllowedSpecification : IAnalysisSpecification
    {
        public string Name
        {
            get 
            { 
                return string.Format(LocalisedResourceService.Instance.GetString("SpecNoStraightnessFiles")); 
            }
        }

        public IList<AnalysisInput> Inputs { get; set; }

        public SpecificationConformance IsStatisfied()
        {
            // Satisfied is the default, so null Inputs, an empty list and any list of two or more
            // inputs all pass unchecked.
            SpecificationConformance conformance = SpecificationConformance.Satisfied;
            // specification not applied for > 1 inputs
            if (Inputs != null && Inputs.Count == 1)
            {
                // The channel is found by indexing Test.Channels with the input's ChannelName. Its
                // Name is then compared ordinally and case-sensitively, so a channel named "atb"
                // passes.
                if (Inputs[0].Test.Channels[Inputs[0].ChannelName].Name == "ATB" || Inputs[0].Test.Channels[Inputs[0].ChannelName].Name == "ATC")
                {
                    conformance = SpecificationConformance.Error;
                }
            }
            return conformance;
        }
    }
}
