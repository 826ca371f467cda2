/*
 * Extends TestHeader with test equipment names, a measurement mode, a target sequence kind, a
 * free-text trigger mode and notes. These add more descriptive fields to the summary of a test.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Library;

namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    public class SearchableTestHeader : TestHeader
    {
        public IEnumerable<string> TestEquipment { get; set; }

        public MeasurementModes MeasurementMode { get; set; }

        public TargetSequenceKind TargetSequenceKind { get; set; }

        public string TriggerMode { get; set; }

        public string Notes { get; set; }
    }
}
