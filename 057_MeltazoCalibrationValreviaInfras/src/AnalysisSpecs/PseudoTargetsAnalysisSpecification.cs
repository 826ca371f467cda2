using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs
{
    /// <summary>
    /// Rejects a single input whose targets contain pseudo targets.
    /// </summary>
    public class PseudoTargetsAnalysisSpecification : IAnalysisSpecification
    {
        public string Name
        {
            get 
            { 
                return string.Format(LocalisedResourceService.Instance.GetString("specNoPseuodoTargets")); 
            }
        }

        public IList<AnalysisInput> Inputs { get; set; }

        public SpecificationConformance IsStatisfied()
        {
            // Starts from FullConformance, so null, empty or multiple inputs always pass
            // unchecked.
            SpecificationConformance conformance = SpecificationConformance.Satisfied;
            // specification not applied for > 1 inputs
            if (Inputs != null && Inputs.Count == 1)
            {
                // Only an explicit true fails; the check reads the first input's method target
                // info.
                if (Inputs[0].Test.Method.TargetInfo.ContainsPseudoTargets == true)
                {
                    conformance = SpecificationConformance.Error;
                }
            }

            return conformance;
        }
    }
}
