/*
 * Accepts a single input whose selected channel is linear or angular, judged by the channel's name
 * through ChannelLibrary.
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
    internal class LinearandAngularOnlySpecification : IAnalysisSpecification
    {

        private readonly IStringService m_stringService;

        public LinearandAngularOnlySpecification(IStringService stringService)
        {
            m_stringService = stringService;
        }

        public IList<AnalysisInput> Inputs { get; set; }

        public string Name
        {
            get
            {
                // Inserts the template label as the first argument of the localized format string.
                return string.Format(CultureInfo.InvariantCulture, m_stringService.GetString("SpecVDI2617Template"), "VDI 2617 Template");

            }
        }

        public SpecificationConformance IsStatisfied()
        {
            // Every other case yields NotApplicable rather than Error, including a null input list
            // or more than one input.
            SpecificationConformance result = SpecificationConformance.NotApplicable;
            if (Inputs != null && Inputs.Count == 1)
            {
                // The channel is found by the input's ChannelName, and then its own Name is what
                // ChannelLibrary classifies; a match on either the angular or the linear check is
                // enough.
                if (ChannelLibrary.IsAngularChannel(Inputs[0].Test.Channels[Inputs[0].ChannelName].Name) || ChannelLibrary.IsLinearChannel(Inputs[0].Test.Channels[Inputs[0].ChannelName].Name))
                {
                    result = SpecificationConformance.Satisfied;
                }
            }
            return result;
        }
    }
}
