/*
 * Specializes the ISO 230-2 analysis service for JIS B 6192. It passes the string service to the
 * base and then overwrites the base's identifying properties.
 */
using System;
using IR = Meltazo.Calibration.Valrevia.Jis6192.Properties.Resources;
using Module = Meltazo.Calibration.Valrevia.Infrastructure.Library.Services.AssemblyInformationProvider;
using SS = Meltazo.Calibration.Valrevia.Infrastructure.Services.IStringService;

namespace Meltazo.Calibration.Valrevia.Jis6192
{
    public class AnalysisService : Iso230.Part2.Analysis.AnalysisService
    {
        #region Constructor

        public AnalysisService(SS stringService)
            : base (stringService)
        {
            // Name keeps a trailing space, and Version is left empty.
            Name = "JIS B 6192 ";
            Year = 1999;
            Version = "";
            Organization = "JSA";
        }
        #endregion
    }
}
