/*
 * Applies the configured marker style to the series of a graph view model. The configuration is
 * read from GraphConfigurationService on every apply, so each call uses the latest MarkerStyle.
 * StyleKey identifies this manipulator by the MarkerStyle entry of GraphViewStyles.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using OxyPlot;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Used to style markers and provides access to the style
    /// </summary>
    public class MarkerPropertyManipulator : IGraphPropertyManipulators
    {
        private readonly string m_styleKey;
        private GraphConfigurationModel m_graphConfigModel;
        private OxyPlot.MarkerType m_currentMarker;

        public MarkerPropertyManipulator()
        {
            m_styleKey = GraphViewStyles.MarkerStyle.ToString();
        }

        /// <summary>
        /// Holds the default MarkerType until ApplyStyleChanges first runs.
        /// </summary>
        public OxyPlot.MarkerType CurrentMarkerStyle
        {
            get { return m_currentMarker; }
        }

        public string StyleKey
        {
            get { return m_styleKey; }
        }

        public void ApplyStyleChanges(GraphControlViewModel graphControlVm)
        {
            SetCurrentStyle();
            // The series are updated only when SourceCollection is a List<IGraphSeries>. Otherwise
            // the cast yields null and no series is touched, although the current marker is still
            // refreshed.
            var series = graphControlVm.Series.SourceCollection as List<IGraphSeries>;
            if (series != null)
            {
                foreach (var serie in series)
                {
                    serie.MarkerType = m_currentMarker;
                }
            }
        }

        private void SetCurrentStyle()
        {
            m_graphConfigModel = GraphConfigurationService.GetInstance();
            m_currentMarker = m_graphConfigModel.MarkerStyle;
        }
    }
}
