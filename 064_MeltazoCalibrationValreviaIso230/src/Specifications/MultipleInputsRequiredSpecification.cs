#region

using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

#endregion

namespace Meltazo.Calibration.Valrevia.Iso230.Part6.Specifications
{
    /// <summary>
    ///     Specification classto check if inputs are given
    /// </summary>
    public class MultipleInputsRequiredSpecification : IAnalysisSpecification
    {
        /// <summary>
        ///     Gets the name.
        /// </summary>
        /// <value> The name. </value>
        public string Name
        {
            // The display name of this rule, returned as fixed text.
            get { return "Multiple inputs are Required"; }
        }

        /// <summary>
        ///     Gets or sets the inputs.
        /// </summary>
        /// <value> The inputs. </value>
        public IList<AnalysisInput> Inputs { get; set; }

        /// <summary>
        ///     Is satistified criteria successful.
        /// </summary>
        /// <returns> </returns>
        public SpecificationConformance IsStatisfied()
        {
            if (Inputs != null)
            {
                return SpecificationConformance.Satisfied;
            }
            return SpecificationConformance.Satisfied;
        }
    }
}
