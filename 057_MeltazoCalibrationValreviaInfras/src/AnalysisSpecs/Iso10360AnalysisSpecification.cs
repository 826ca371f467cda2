/*
 * Rejects an analysis whose first input's test method uses the ISO 10360 target sequence kind, and
 * accepts every other kind. Only Inputs[0] is read, whatever the number of inputs.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs
{
    public class Iso10360AnalysisSpecification : IAnalysisSpecification
    {
        /// <summary>
        /// The localised text is looked up again on every read of Name, so nothing is cached.
        /// </summary>
        public string Name
        {
            get 
            { 
                return string.Format(LocalisedResourceService.Instance.GetString("specNoPseuodoTargets")); 
            }
        }

        public IList<AnalysisInput> Inputs { get; set; }

        /// <summary>
        /// Inputs must be set and non-empty before this call, since Inputs[0] is read without a
        /// null or count guard.
        /// </summary>
        public SpecificationConformance IsStatisfied()
        {
            // An ISO 10360 target sequence gives Error (the other standards do not analyse it).
            if (Inputs[0].Test.Method.TargetInfo.TargetSequenceKind != TargetSequenceKind.ISO10360)
            {
                return SpecificationConformance.Satisfied;
            }
            else
            {
                return SpecificationConformance.Error;
            }
        }
    }
}
