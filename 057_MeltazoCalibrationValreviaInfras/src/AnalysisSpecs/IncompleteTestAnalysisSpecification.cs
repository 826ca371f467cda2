/*
 * Reports the first analysis input's test as an error when its system tags contain the exact tag
 * "Incomplete", and as satisfied otherwise.
 */
using System.Collections.Generic;
using System.Linq;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs
{
    /// <summary>
    /// Specification for incomplete tests, format is: <see cref="Meltazo.Calibration.Lonsbrough.Infrastructure.Interfaces.IAnalysisSpecification"/>
    /// </summary>
    public class IncompleteTestAnalysisSpecification : IAnalysisSpecification
    {
        public string Name
        {
            // The name is the localised resource text for the key shown, passed through
            // string.Format with no arguments.
            get { return string.Format(LocalisedResourceService.Instance.GetString("specNoPseuodoTargets")); }
        }

        public IList<AnalysisInput> Inputs
        {
            get;
            set;
        }

        /// <summary>
        /// Main spec evaluator, for functionality see <see cref="IAnalysisSpecification.IsStatisfied"/>
        /// </summary>
        /// <returns></returns>
        public SpecificationConformance IsStatisfied()
        {
            // Inputs must hold at least one entry with a non-null Test and SystemTags.
            // FirstOrDefault returns null when no tag matches, which leads to Satisfied. A match
            // returns "Incomplete", which is non-empty and leads to Error. The comparison is
            // case-sensitive, so "incomplete" does not match.
            if (!string.IsNullOrEmpty(Inputs[0].Test.SystemTags.FirstOrDefault(c => c.Equals("Incomplete"))))
                return SpecificationConformance.Error;
            return SpecificationConformance.Satisfied;
        }
    }
}
