namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// The saved order and visibility of the analyses of one measurement group.
    /// </summary>
    [Serializable]
    public class AnalysisGroupInfo
    {
        public AnalysisGroupInfo()
        {
            AnalysisPositions = new List<AnalysisPosition>();
        }

        public string MeasurementGroupName { get; set; }

        public List<AnalysisPosition> AnalysisPositions { get; set; }
    }

    /// <summary>
    /// The position and visibility of one analysis module in its group.
    /// </summary>
    [Serializable]
    public class AnalysisPosition
    {
        public Guid AnalysisGuid { get; set; }

        public string AnalysisName { get; set; }

        public int Position { get; set; }

        public bool IsVisible { get; set; }
    }
}
