/*
 * Holds one analysis run: the date, the analysis description, the channels analysed and a keyed
 * result set of analysis features that starts empty and is filled in afterwards.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Analysis
{
    /// <summary>
    /// This is the top level object to define an analysis
    /// </summary>
    public class AnalysisDocument
    {
        /// <summary>
        /// Date, info and channel list are stored as given, with no null checks; Id is not set here
        /// and must be assigned by the caller.
        /// </summary>
        public AnalysisDocument(DateTime date, IAnalysisInfo analysisInfo, IList<ChannelRecord> channels)
        {
            this.Date = date;
            this.AnalysisInfo = analysisInfo;
            this.Channels = channels;
            this.Results = new Dictionary<string, IAnalysisFeature>();
        }

        public IAnalysisInfo AnalysisInfo { get; set; }
        public IList<ChannelRecord> Channels { get; set; }
        public DateTime Date { get; set; }
        public Guid Id { get; set; }
        public IDictionary<string, IAnalysisFeature> Results { get; set; }
    }


}
