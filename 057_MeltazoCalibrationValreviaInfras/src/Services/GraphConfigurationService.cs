using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// Keeps one process-wide graph configuration in a static field, created lazily with defaults
    /// by GetInstance or recreated by SetDefaultSettings. UpdateGraphConfigurations copies values
    /// into that existing object, so references already handed out see the change. Callers must
    /// create the instance before updating it or reading manual axes, because those methods use the
    /// field without a null check.
    /// </summary>
    public class GraphConfigurationService
    {
        #region Private Fields

        private static GraphConfigurationModel s_graphConfiguration = null;

        #endregion

        public static GraphConfigurationModel GetInstance()
        {
            if (s_graphConfiguration == null)
            {
                SetDefaultSettings();
            }
            return s_graphConfiguration;
        }

        /// <summary>
        /// Replaces the object instead of resetting it, so callers still holding the previous
        /// instance keep the old values. Axis scales and ShowExponentialScale are not set here and
        /// keep the model's own initial values.
        /// </summary>
        public static void SetDefaultSettings()
        {
            s_graphConfiguration = new GraphConfigurationModel();
            s_graphConfiguration.BwMode = false;
            s_graphConfiguration.LineSize = 1;
            s_graphConfiguration.ShowGrid = true;
            s_graphConfiguration.ShowLegend = true;
            s_graphConfiguration.MarkerStyle = OxyPlot.MarkerType.Circle;
            s_graphConfiguration.XAxisScaleMode = Graph.AxisScaleMode.Automatic;
            s_graphConfiguration.YAxisScaleMode = Graph.AxisScaleMode.Automatic;
        }

        /// <summary>
        /// Throws NullReferenceException if neither GetInstance nor SetDefaultSettings ran first,
        /// or if graphConfig is null.
        /// </summary>
        public static void UpdateGraphConfigurations(GraphConfigurationModel graphConfig)
        {
            s_graphConfiguration.BwMode = graphConfig.BwMode;
            s_graphConfiguration.LineSize = graphConfig.LineSize;
            s_graphConfiguration.ShowGrid = graphConfig.ShowGrid;
            s_graphConfiguration.ShowLegend = graphConfig.ShowLegend;
            s_graphConfiguration.MarkerStyle = graphConfig.MarkerStyle;
            s_graphConfiguration.XAxisScaleMode = graphConfig.XAxisScaleMode;
            s_graphConfiguration.YAxisScaleMode = graphConfig.YAxisScaleMode;
            s_graphConfiguration.XAxisScale = graphConfig.XAxisScale;
            s_graphConfiguration.YAxisScale = graphConfig.YAxisScale;
            s_graphConfiguration.ShowExponentialScale = graphConfig.ShowExponentialScale;
        }

        /// <summary>
        /// Returns only the axes not in Automatic mode, X before Y: zero, one or two entries; with
        /// both automatic the list is empty.
        /// </summary>
        public static IList<AxisScale> GetManualAxesSettings()
        {
            List<AxisScale> manualAxis = new List<AxisScale>();

            if (s_graphConfiguration.XAxisScaleMode != AxisScaleMode.Automatic)
            {
                manualAxis.Add(s_graphConfiguration.XAxisScale);
            }

            if (s_graphConfiguration.YAxisScaleMode != AxisScaleMode.Automatic)
            {
                manualAxis.Add(s_graphConfiguration.YAxisScale);
            }

            return manualAxis;
        }
    }
}
