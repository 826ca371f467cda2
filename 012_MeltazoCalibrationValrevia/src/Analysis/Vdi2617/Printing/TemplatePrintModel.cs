/*
 * Adds two more reading lists to the plot print model; the inherited constructor does not create
 * them, so they stay null until assigned.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Printing
{
    public class TemplatePrintModel: PlotPrintModel 
    {
        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeaturesSet1 { get; set; }

        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeaturesSet2 { get; set; }
    }
}
