using System.ComponentModel;
using OxyPlot;
using OxyPlot.Series;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Area series whose tracker text follows the unit and precision settings, and which can drop
    /// its colours and later put them back.
    /// </summary>
    public class LonsbroughAreaSeries : AreaSeries, ISupportCustomPrecision, IGraphSeries, INotifyPropertyChanged
    {
        private readonly GraphPrecisionHelper m_precisionHelper;

        public event PropertyChangedEventHandler PropertyChanged;

        private OxyColor m_lineColor;
        private OxyColor m_areaColor;

        public LonsbroughAreaSeries(string title)
        {
            Title = title;
            m_precisionHelper = new GraphPrecisionHelper();
        }

        public LonsbroughAreaSeries(string title, GraphUnitSpecs unitSpecs)
        {
            Title = title;
            m_precisionHelper = new GraphPrecisionHelper();
            XUnit = unitSpecs.XUnit;
            YUnit = unitSpecs.YUnit;
            PrecisionX = unitSpecs.XPrecision;
            PrecisionY = unitSpecs.YPrecision;
            // Only this constructor sets the direction; the title-only constructor keeps the
            // default value.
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
        /// Sets or returns the Fill Colour
        /// </summary>
        public OxyColor Color
        {
            get { return Fill; }
            set
            {
                Fill = value;
                m_areaColor = value;
                // The event is raised as "Fill" rather than "Color", so listeners must watch that
                // name.
                OnPropertyChanged("Fill");
            }
        }

        /// <summary>
        /// Sets or returns the Border Colour
        /// </summary>
        public OxyColor Border
        {
            get { return base.Color; }
            set
            {
                m_lineColor = value;
                base.Color = value;
                OnPropertyChanged("Border");
            }
        }

        /// <summary>
        /// Used to provide a non static event to render objects based on size
        /// </summary>
        public int Size
        {
            get
            {
                return (int)MarkerSize;
            }
            set
            {
                // One value sets both the marker size and the line thickness.
                MarkerSize = (double)value;
                StrokeThickness = (double)value;
                OnPropertyChanged("Size");
            }
        }

        public GraphDirectionSense Direction { get; set; }

        public bool Visible
        {
            get { return IsVisible; }
            set { IsVisible = value; }
        }

        /// <summary>
        /// Sets or returns the area fill colour
        /// </summary>
        public new OxyColor Fill
        {
            get { return base.Fill; }
            set
            {
                m_areaColor = value;
                base.Fill = value;
            }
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
            // Each colour is read before it is cleared; afterwards the backing fields are set
            // again because the Fill setter has just overwritten m_areaColor with null.
            var tmpColour = base.Color;
            var tmpFillColour = Fill;
            Fill = OxyColors.Undefined;
            base.Color = OxyColors.Undefined;
            m_lineColor = tmpColour;
            m_areaColor = tmpFillColour;
            LineStyle = LineStyle.Automatic;
        }

        /// <summary>
        /// Restore colour values after white mode has been disabled.
        /// </summary>
        public void RestoreColour()
        {
            // Only correct after RemoveColour has run, or after both colours were set through the
            // properties.
            Fill = m_areaColor;
            base.Color = m_lineColor;
            LineStyle = LineStyle.Solid;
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
