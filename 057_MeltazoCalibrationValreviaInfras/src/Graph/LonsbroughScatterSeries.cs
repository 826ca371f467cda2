/*
 * An OxyPlot scatter series with per-axis precision and units, change notification and a
 * colour-removal toggle. Setting any precision or unit rebuilds TrackerFormatString through the
 * GraphPrecisionHelper. The colour setters record the latest colours in private fields, so
 * RemoveColour can switch to black outlines with no fill and RestoreColour can bring the colours
 * back. Call RestoreColour before calling RemoveColour a second time, because a second removal
 * would save black and undefined as the colours to restore.
 */
using System.ComponentModel;
using OxyPlot;
using OxyPlot.Series;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    public class LonsbroughScatterSeries : ScatterSeries, ISupportCustomPrecision, IGraphSeries, INotifyPropertyChanged
    {
        private readonly GraphPrecisionHelper m_precisionHelper;

        public event PropertyChangedEventHandler PropertyChanged;

        private OxyColor m_markerColor;
        private OxyColor m_markerFillColor;

        /// <summary>
        /// With this constructor, precision stays 0, units stay null and TrackerFormatString is not
        /// set, so OxyPlot's own tracker text applies until a precision or unit is assigned.
        /// </summary>
        public LonsbroughScatterSeries(string title)
        {
            Title = title;
            m_precisionHelper = new GraphPrecisionHelper();
        }

        public LonsbroughScatterSeries(string title, GraphUnitSpecs unitSpecs)
        {
            Title = title;
            m_precisionHelper = new GraphPrecisionHelper();
            // Each assignment rebuilds the tracker string, so after the fourth one it reflects all
            // four values.
            XUnit = unitSpecs.XUnit;
            YUnit = unitSpecs.YUnit;
            PrecisionX = unitSpecs.XPrecision;
            PrecisionY = unitSpecs.YPrecision;
            Direction = GraphDirectionSense.Directionless;
        }

        /// <summary>
        /// Number of decimal places on the X axis
        /// </summary>
        public int PrecisionX
        {
            get { return m_precisionHelper.PrecisionX; }
            set
            {
                m_precisionHelper.PrecisionX = value;
                UpdateTrackerString();
            }
        }

        /// <summary>
        /// Number of decimal places on the Y axis
        /// </summary>
        public int PrecisionY
        {
            get { return m_precisionHelper.PrecisionY; }
            set
            {
                m_precisionHelper.PrecisionY = value;
                UpdateTrackerString();
            }
        }

        /// <summary>
        /// String representation of X axis unit
        /// </summary>
        public string XUnit
        {
            get { return m_precisionHelper.XUnit; }
            set
            {
                m_precisionHelper.XUnit = value;
                UpdateTrackerString();
            }
        }

        /// <summary>
        /// String representation of Y axis unit
        /// </summary>
        public string YUnit
        {
            get { return m_precisionHelper.YUnit; }
            set
            {
                m_precisionHelper.YUnit = value;
                UpdateTrackerString();
            }
        }

        /// <summary>
        /// Name is an alias of Title that also raises a "Name" change notification.
        /// </summary>
        public new string Name
        {
            get { return Title; }

            set
            {
                Title = value;
                OnPropertyChanged("Name");
            }
        }

        /// <summary>
        /// Returns or sets the border colour
        /// </summary>
        public OxyColor Border
        {
            // Border reads and writes MarkerStroke through Color. Only "Border" is raised, because
            // the Color setter raises no notification.
            get { return Color; }
            set
            {
                Color = value;
                OnPropertyChanged("Border");
            }
        }

        /// <summary>
        /// Returns the marker size; setting it has no effect
        /// </summary>
        public int Size
        {
            // Returns MarkerSize truncated to an int. Assigned values are discarded.
            get { return (int)MarkerSize; }
            set
            {
            }
        }

        public OxyColor Color
        {
            // Color maps to the marker outline and also updates the saved stroke colour used by
            // RestoreColour.
            get { return MarkerStroke; }
            set
            {
                MarkerStroke = value;
                m_markerColor = value;
            }
        }

        public new OxyColor MarkerFill
        {
            get { return base.MarkerFill; }
            set
            {
                base.MarkerFill = value;
                m_markerFillColor = value;
                OnPropertyChanged("MarkerFill");
            }
        }

        public new OxyColor MarkerStroke
        {
            get { return base.MarkerStroke; }
            set
            {
                // Updating m_markerColor here keeps the saved colour in step with the latest
                // outline, including changes made through Color or Border.
                base.MarkerStroke = value;
                m_markerColor = value;
                OnPropertyChanged("MarkerStroke");
            }
        }

        public new LineStyle LineStyle
        {
            // Always reports no connecting line, and assignments are ignored.
            get { return LineStyle.None; }
            set { ; }
        }

        public double StrokeThickness
        {
            get
            {
                // Stroke thickness is treated as marker size, so setting it resizes the markers.
                return MarkerSize;
            }
            set
            {
                MarkerSize = value;
            }
        }

        public GraphDirectionSense Direction { get; set; }

        public bool Visible
        {
            get { return IsVisible; }
            set { IsVisible = value; }
        }

        public void AddToPlot(PlotModel plot)
        {
            plot.Series.Add(this);
        }

        /// <summary>
        /// Removes colour values, and store them so that the values can still accessed and restored at a later date
        /// </summary>
        public void RemoveColour()
        {
            // The colours must be captured first. The setters below overwrite both saved fields
            // with black and undefined, and the two assignments after them put the captured
            // colours back.
            var tmpMarkerStrokeColour = MarkerStroke;
            var tmpMarkerColour = MarkerFill;

            MarkerStroke = OxyColors.Black;
            MarkerFill = OxyColors.Undefined;
            m_markerColor = tmpMarkerStrokeColour;
            m_markerFillColor = tmpMarkerColour;
        }

        /// <summary>
        /// Restore colour values after white mode has been disabled.
        /// </summary>
        public void RestoreColour()
        {
            // Color and MarkerStroke both write the outline colour, but only the MarkerStroke
            // setter raises a change notification for it.
            Color = m_markerColor;
            MarkerFill = m_markerFillColor;
            MarkerStroke = m_markerColor;
        }

        /// <summary>
        /// Updates the format string for displaying tracking text
        /// </summary>
        private void UpdateTrackerString()
        {
            TrackerFormatString = m_precisionHelper.GetTrackerString();
        }

        /// <summary>
        /// Raises any property changed events that occur
        /// </summary>
        /// <param name="name"></param>
        private void OnPropertyChanged(string name)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }
    }
}
