/*
 * Checks the inputs for a two-input analysis and returns Satisfied only when there are exactly two
 * inputs and each channel name is "ATB" or "ATC". Every other case gives Error.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace StraightnessDerived.Specifications
{
    public class DoubleStraightnessInputRequiredSpecification : IAnalysisSpecification
    {
        #region Implementation of IAnalysisSpecification

        public string Name
        {
            get { return "Double Straightness Inputs Required"; }
        }

        public IList<AnalysisInput> Inputs { get; set; }

        public SpecificationConformance IsStatisfied()
        {
            // A null list, or a count other than two, fails here. For example, three inputs fall
            // through to Error.
            if (Inputs != null && (Inputs.Count == 2))
            {
                // Each input is checked on its own and the match is exact and case-sensitive, so
                // two inputs that are both "ATB" still pass.
                if ((Inputs[0].ChannelName == "ATB" || Inputs[0].ChannelName == "ATC") &&
                    (Inputs[1].ChannelName == "ATB" || Inputs[1].ChannelName == "ATC"))
                {
                    return SpecificationConformance.Satisfied;
                }
            }
            return SpecificationConformance.Error;
        }
        #endregion
    }
}
