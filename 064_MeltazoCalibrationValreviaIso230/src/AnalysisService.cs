/*
 * Part 2 analysis service relabelled as ISO 230-6 of 2002 by ISO, with an added settable diagonal
 * name.
 */
namespace Meltazo.Calibration.Valrevia.Iso230.Part6
{
    using Infrastructure.Services;
    using Part2.Analysis;

    public class AnalysisService : Part2.Analysis.AnalysisService
    {
        public AnalysisService(IStringService stringService) : base(stringService)
        {
            Name = "ISO 230-6";
            Year = 2002;
            Organization = "ISO";
        }


        public string DiagonalName { get; set; }
    }
}
