/*
 * Gives a localized slope removal specification name for VDI 2617 and always reports it as
 * satisfied.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Specifications
{
    public class SlopeRemovalSpecification : IAnalysisSpecification
    {

        private readonly IStringService m_stringService;
        public SlopeRemovalSpecification(IStringService stringService)
        {
            m_stringService = stringService;
        }

        public IList<AnalysisInput> Inputs { get; set; }

        public string Name
        {
            get {
                // The standard name fills the first placeholder of the localized text.
                return string.Format(CultureInfo.InvariantCulture, m_stringService.GetString("SpecSlopeRemoval"), "VDI 2617");
            }
        }

        public SpecificationConformance IsStatisfied()
        {
            // Inputs is never read, so even a null or empty input list counts as satisfied.
            return SpecificationConformance.Satisfied;
        }
    }
}
