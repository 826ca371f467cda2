/*
 * Supplies the ISO 230-2 2014 analysis service: the base AnalysisService with name "ISO 230-2",
 * year 2014 and empty version and organization.
 */
using System;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis;

namespace Meltazo.Calibration.Valrevia.Iso230_2_2014
{
    public class AnalysisServiceIso2014 : AnalysisService
    {
        public AnalysisServiceIso2014(IStringService stringService) : base(stringService)
        {
            base.Name = "ISO 230-2";
            base.Year = 2014;
            base.Version = "";
            base.Organization = "";
        }
    }
}
