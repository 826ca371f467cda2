/*
 * Groups the strings that describe a whole analysis with a list of StraightnessAnalysisPrintModel
 * items, one print model per entry. The constructor starts that list empty so callers can append
 * to it directly. The class holds no logic, only settable values for a printing step.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
namespace StraightnessDerived.Printing
{
   public class StraightnessAnalysis_Plot_Printing
   {
        public StraightnessAnalysis_Plot_Printing()
        {
            PrintModels=new List<StraightnessAnalysisPrintModel>();
        }
        public string AnalaysisName { get; set; }
        public string ErrorFormula { get; set; }
        public string AnalysisErrorType { get; set; }
        public string AnalysisErrorValue { get; set; }
        public string StyleSheetPath { get; set; }
        public string AnalysisValueString { get; set; }
        public List<StraightnessAnalysisPrintModel> PrintModels { get; set; }
        public string AnalysisCalculationType { get; set; }
   
    }
}
