/*
 * Pairs a channel name with the analysis module data kept for that channel, as a serializable
 * record with public settable properties.
 */
#region UsingDirectives

using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.CombinedReport.ViewModel;

#endregion UsingDirectives

namespace Meltazo.Calibration.CombinedReport.Services
{
    [Serializable]
    public class PrintableModulesGroup
    {
        public string ChannelName
        {
            get;
            set;
        }

        /// <summary>
        /// Stays null until a caller assigns it, since no constructor creates the list.
        /// </summary>
        public List<AnalysisModuleData> Modules
        {
            get;
            set;
        }
    }
}
