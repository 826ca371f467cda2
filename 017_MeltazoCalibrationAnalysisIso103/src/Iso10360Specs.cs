/*
 * Decides whether the analysis can run on its inputs: the specification is met only when exactly
 * one input is given and the channel it names in its test is titled "ISO-10360 data", and every
 * other case reports Error.
 */
namespace Meltazo.Calibration.Analysis.Iso10360 {
    using System.Collections.Generic;
    using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Model.Interface;

    ///<summary>
    /// Accepts a single input whose channel holds ISO-10360 data.
    ///</summary>
    internal class Iso10360Specs: IAnalysisSpecification {
        #region Public Properties

        public IList<AnalysisInput> Inputs { get; set; }

        public string Name {
            get { return "All allowed for now"; }
        }

        public SpecificationConformance IsStatisfied()
        {
            // The null and count checks run first, so the && short-circuit stops before Inputs[0]
            // is read; two inputs, for example, fall through to Error.
            if (this.Inputs != null && this.Inputs.Count == 1 && this.Inputs[0].Test.Channels[this.Inputs[0].ChannelName].Name.Equals("ISO-10360 data"))
            {

                return SpecificationConformance.Satisfied;
            }

            return SpecificationConformance.Error;
        }

        #endregion
    }
}
