using System.ComponentModel;
using OxyPlot;
using OxyPlot.Series;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Line series whose tracker text follows the unit and precision settings, and which can drop
    /// its colours and later put them back.
    /// </summary>
    public class LonsbroughLineSeries : LineSeries, ISupportCustomPrecision, IGraphSeries, INotifyPropertyChanged
    {
        private readonly GraphPrecisionHelper m_precisionHelper;

        public event PropertyChangedEventHandler PropertyChanged;

        private OxyColor m_lineColor;
        private OxyColor m_markerColor;

        /// <summary>
        /// A series built this way has a null tracker format until a unit or precision is set.
        /// </summary>
        public LonsbroughLineSeries(string title)
        {
            Title = title;
            m_precisionHelper = new GraphPrecisionHelper();
        }

        public LonsbroughLineSeries(string title, GraphUnitSpecs unitSpecs)
        {
            Title = title;
            m_precisionHelper = new GraphPrecisionHelper();
            XUnit = unitSpecs.XUnit;
            YUnit = unitSpecs.YUnit;
            PrecisionX = unitSpecs.XPrecision;
            PrecisionY = unitSpecs.YPrecision;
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
        /// returns or sets the marker/data point colour
        /// </summary>
        public new OxyColor MarkerFill
        {
            get { return base.MarkerFill; }
            set
            {
                base.MarkerFill = value;
                m_markerColor = value;
                OnPropertyChanged("MarkerFill");
            }
        }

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
        /// Returns or sets the line colour of the line series
        /// </summary>
        public OxyColor Color
        {
            get { return base.Color; }
            set
            {
                base.Color = value;
                m_lineColor = value;
                OnPropertyChanged("Color");
            }
        }

        public OxyColor Border
        {
            get { return Color; }
            set
            {
                Color = value;
                OnPropertyChanged("Border");
            }
        }

        /// <summary>
        /// Provides a non static event to render objects based on size, currently doesnt affect marker size
        /// </summary>
        public int Size
        {
            get { return (int)StrokeThickness; }
            set
            {
                // Only the line thickness changes; the marker size stays as it is.
                StrokeThickness = value;
                OnPropertyChanged("Size");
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
            // The values are read first, because the Color and MarkerFill setters below overwrite
            // the backing fields with null.
            var tmpLineColour = Color;
            var tmpFillColour = MarkerFill;
            Color = OxyColors.Undefined;
            // Markers get a black outline while colour is removed.
            MarkerStroke = OxyColors.Black;
            MarkerFill = OxyColors.Undefined;
            m_lineColor = tmpLineColour;
            m_markerColor = tmpFillColour;
        }

        /// <summary>
        /// Restore colour values after white mode has been disabled.
        /// </summary>
        public void RestoreColour()
        {
            // The marker outline takes the saved line colour, not the outline colour it had before
            // removal.
            MarkerStroke = m_lineColor;
            MarkerFill = m_markerColor;
            Color = m_lineColor;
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

        /// <summary>
        /// Updates the format string for displaying tracking text
        /// </summary>
        private void UpdateTrackerString()
        {
            TrackerFormatString = m_precisionHelper.GetTrackerString();
        }
    }
}
