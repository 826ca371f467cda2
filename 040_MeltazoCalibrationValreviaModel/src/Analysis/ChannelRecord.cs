using System;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Analysis
{
    /// <summary>
    /// A reference to the tests which are being analysed
    /// </summary>
    public struct ChannelRecord
    {
        
        /// <summary>
        /// The channel name. Combined with the TestId it should uniquely resolve to a channel
        /// </summary>
        public string ChannelName { get; set; }


        /// <summary>
        /// GUID generated when the test was performed that will uniquely identify this test
        /// </summary>
        public Guid TestId { get; set; }
    }
}
