/*
 * Serializable records of one measurement group's analyses. Each AnalysisPosition raises
 * PropertyChanged whenever its Position or IsVisible is set, so bound views follow edits to order
 * and visibility.
 */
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
            // Starts empty rather than null so entries can be added at once, though a caller or
            // serializer may still replace the list.
            AnalysisPositions = new List<AnalysisPosition>();
        }

        public string MeasurementGroupName { get; set; }

        public List<AnalysisPosition> AnalysisPositions { get; set; }
    }

    /// <summary>
    /// The position and visibility of one analysis module in its group.
    /// </summary>
    [Serializable]
    public class AnalysisPosition : System.ComponentModel.INotifyPropertyChanged
    {
        private int m_position;

        private bool m_isVisible;

        /// <summary>
        /// Keeps subscribed handlers out of binary serialization, which would otherwise try to
        /// serialize every subscriber along with the record.
        /// </summary>
        [field: NonSerialized]
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        public Guid AnalysisGuid { get; set; }

        public string AnalysisName { get; set; }

        public int Position
        {
            get { return m_position; }
            set { m_position = value; PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(nameof(Position))); }
        }

        public bool IsVisible
        {
            get { return m_isVisible; }
            set { m_isVisible = value; PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(nameof(IsVisible))); }
        }
    }
}
