/*
 * Reports whether the VDI 2617 analysis can run on the selection: it needs exactly one input whose
 * test is bidirectional, the same case AnalysisService.Analyse throws on.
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
    public class BidirectionalOnlySpecification : IAnalysisSpecification
    {
        private readonly IStringService m_stringService;

        public BidirectionalOnlySpecification(IStringService stringService) { 
            m_stringService = stringService; 
        }

        public IList<AnalysisInput> Inputs { get; set; }

        public string Name
        {
            get
            {
                // The localized template receives the standard name as its first format argument.
                return string.Format(CultureInfo.InvariantCulture, m_stringService.GetString("SpecBidirectionalFiles"), "VDI 2617");
            }
        }

        public SpecificationConformance IsStatisfied()
        {
            // A null input list, no input, several inputs or a unidirectional test all leave the
            // result at Error.
            SpecificationConformance result = SpecificationConformance.Error;
            if (Inputs != null && Inputs.Count == 1 && Inputs[0].Test.Method.TargetInfo.IsBidirectional)
            {
                result = SpecificationConformance.Satisfied;
            }
            return result;
        }

       
    }
}
