/*
 * An analysis specification that requests a named certificate from the infrastructure service and
 * then reports satisfied.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs
{
    public class InvalidLicenceSpec : IAnalysisSpecification
    {
        private string m_name= "InvalidLicenceSpec";
        private IList<AnalysisInput> m_inputs;

        public string Name
        {
            get { return m_name; }
        }

        public IList<AnalysisInput> Inputs
        {
            set { m_inputs = value; }
        }

        public SpecificationConformance IsStatisfied()
        {
            // The returned certificate is discarded. If the lookup throws, the exception reaches
            // the caller instead of a conformance value.
            InfrastructureService.Instance.GetCertificate("LCPD_Lonsbrough_Analysis");
            return SpecificationConformance.Satisfied;
        }
    }
}
