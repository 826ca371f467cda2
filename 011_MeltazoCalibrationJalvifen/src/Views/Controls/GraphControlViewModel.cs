using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.ViewModels;
using Meltazo.Calibration.UnitService.Interface;
using Axis = OxyPlot.Axes.Axis;
#pragma warning disable 618
namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    public class GraphControlViewModel
    {
        #region Members

        private double m_errorRange;
        private IDictionary<string, DataPointSeries> m_series;
        private ObservableCapturePointCollection m_points;
        private Axis m_targetAxis;
        private Axis m_errorAxis;
        private PlotController m_plotController;
        private LineSeries m_currentSeries;
        private OxyColor m_foregroundColor;
        private OxyColor m_primaryLineColor;
        private OxyColor m_secondaryLineColor;
        private OxyColor m_markerColor;

        #endregion

        #region Properties

        public PlotModel PlotModel  { get; private set;  }

        public PlotController Controller
        {
            get
            {
                return m_plotController;
            }
        }

        /// <summary>
        /// Current series gets or sets the currently capture direction
        /// </summary>
        public LineSeries CurrentSeries
        {
            get
            {
                return m_currentSeries;
            }
            set
            {
                if(value == null)
                {
                    throw new ArgumentNullException("value");
                }
                if(m_currentSeries != null)
                {
                    m_currentSeries.StrokeThickness = 0.3;
                    m_currentSeries.MarkerSize = 1.3;
                }
                m_currentSeries = value;
                m_currentSeries.StrokeThickness = 2;
                m_currentSeries.MarkerSize = 3;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public GraphControlViewModel(ObservableCapturePointCollection points)
        {
            PlotModel = new PlotModel
            {
                PlotAreaBackground = OxyColors.Transparent,
                PlotAreaBorderColor = OxyColors.Transparent,
                PlotMargins = new OxyThickness(50, double.NaN, double.NaN, double.NaN)  //Make sure there is room for left axes
            };
            PlotModel.Legends.Add(new OxyPlot.Legends.Legend { LegendBackground = OxyColors.Transparent, LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside });

            m_foregroundColor = OxyColors.White;
            m_primaryLineColor = OxyColors.White;
            m_secondaryLineColor = OxyColors.White;
            m_markerColor = OxyColors.White;

            m_series = new Dictionary<string, DataPointSeries>();

            // Switch off middle/right mouse plot control
            m_plotController = new PlotController();
            // Middle-button dragging and Shift with the right button no longer pan or zoom; the
            // other default bindings stay.
            m_plotController.UnbindMouseDown(OxyMouseButton.Middle, OxyModifierKeys.None);
            m_plotController.UnbindMouseDown(OxyMouseButton.Right, OxyModifierKeys.Shift);

            UpdateOxyplotColors();

            InitializeCapturePoints(points);
        }

        #endregion Constructors

        #region Private methods

        private void UpdateOxyplotColors()
        {
            // Without a WPF application, as in tests, the white defaults from the constructor stay
            // in use.
            if(Application.Current == null)
            {
                return;
            }
            var colorBrush = Application.Current.FindResource("UI.ForegroundBrush") as SolidColorBrush;
            m_foregroundColor = ConvertSolidBrushToOxyColor(colorBrush);

            var primaryLineColor = Application.Current.FindResource("GraphPrimaryLineColor") as SolidColorBrush;
            m_primaryLineColor = ConvertSolidBrushToOxyColor(primaryLineColor);

            var secondaryLineColor = Application.Current.FindResource("GraphSecondaryLineColor") as SolidColorBrush;
            m_secondaryLineColor = ConvertSolidBrushToOxyColor(secondaryLineColor);

            var markerColor = Application.Current.FindResource("GraphMarkerColor") as SolidColorBrush;
            m_markerColor = ConvertSolidBrushToOxyColor(markerColor);

            PlotModel.TextColor = m_foregroundColor;
            foreach(var axis in PlotModel.Axes)
            {
                axis.ExtraGridlineColor = m_foregroundColor;
            }

            // At construction this runs before m_points is set, so UpdatePlot returns early with
            // nothing drawn.
            UpdatePlot(m_points);
        }

        private static OxyColor ConvertSolidBrushToOxyColor( SolidColorBrush brush )
        {
            // Every resource looked up must be a SolidColorBrush; any other brush type becomes
            // null after the cast and fails here.
            Guard.ArgumentNotNull( brush, "brush" );

            var color = brush.Color;
            return OxyColor.FromArgb( color.A, color.R, color.G, color.B );
        }

        private void InitializeCapturePoints(ObservableCapturePointCollection points)
        {
            // Monitor changes to the capture points list so we can keep the graph up-to-date
            points.CollectionChanged += PointsCollectionChanged;
            points.UnitChanged += PointsUnitChanged;
            points.ChannelChanged += GraphChannelUpdated;
            HookupToPropertyChangedForError(points);

            //Clear out any old axes & series
            PlotModel.Axes.Clear();
            CreateTargetAxis();
            CreateErrorAxis();
            // The target axis is created before resizing; ResizeTargetAxis skips it when there is
            // no target unit, as CreateTargetAxis leaves it unset then.
            ResizeTargetAxis();

            UpdatePlot( points );
        }

        private void GraphChannelUpdated(object sender, EventArgs e)
        {
            // Clear out any old axes & series
            PlotModel.Axes.Clear();
            // Every series is emptied so UpdatePlot rebuilds each one from the new channel's
            // points.
            foreach(var series in m_series.Values)
            {
                series.Points.Clear();
            }
            CreateTargetAxis();
            CreateErrorAxis();
            ResizeTargetAxis();

            UpdatePlot(m_points);
        }

        private void PointsUnitChanged(object sender, PropertyChangedEventArgs e)
        {
            // Update the measurement unit and the error range
            if (e.PropertyName == "ErrorUnit")
            {
                if (m_points != null && m_errorAxis != null)
                {
                    m_errorAxis.Unit = m_points.ErrorUnit.Symbol;
                    ResetErrorRange();
                }
            }
             else if (e.PropertyName == "TargetUnit")
            {
                if (m_points != null && m_targetAxis != null)
                {
                    m_targetAxis.Unit = m_points.TargetUnit.Symbol;
                    ResizeTargetAxis();
                }
            }
        }

        private void ResetErrorRange()
        {
            // Zeroing first lets the recomputed range follow the current data after a unit change
            // instead of keeping the old, wider value.
            m_errorRange = 0;
            UpdateErrorAxisRange();
        }

        private void points_ErrorsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.Action == NotifyCollectionChangedAction.Add)
            {
                UpdatePlot(m_points);
            }
            else if(e.Action == NotifyCollectionChangedAction.Replace)
            {
                ReplacePlotPoints(e.NewItems);
            }
        }

        private void ReplacePlotPoints(IList newItems)
        {
            foreach(ChannelError err in newItems)
            {
                //Locate the point in the capture point list & determine in which run it sits
                var validPoints = m_points.Where(x => x.Errors.Count > 0 && !x.Errors[0].IsMissed).ToList();
                ObservableCapturePoint relevantPoint = null;
                int index = 0;
                while(relevantPoint == null && index < validPoints.Count)
                {
                    ObservableCapturePoint point = validPoints[index];
                    if (point.Errors.Where(x => x.TargetIndex == err.TargetIndex && x.ChannelName == err.ChannelName).FirstOrDefault() != null)
                    {
                        relevantPoint = point;
                    }
                    else
                    {
                        index++;
                    }
                }
                

                //Get the equivalent plot point and update
                if(relevantPoint != null)
                {
                    //1. Find the series that the relevant point belongs to
                    int preSeriesCount = 0;
                    int seriesOffset = 0;
                    // Series are laid end to end in dictionary order and the index counts valid
                    // points across all of them, so this walks past whole series until the index
                    // falls inside one. Example: sizes 4 and 5 with index 6 stop at the second
                    // series, local position 2.
                    while(preSeriesCount + m_series.ElementAt(seriesOffset).Value.Points.Count <= index)
                    {
                        preSeriesCount += m_series.ElementAt(seriesOffset).Value.Points.Count;
                        seriesOffset++;
                    }
                    var series = m_series.ElementAt(seriesOffset).Value;
                    var oldPoint = series.Points[index - preSeriesCount];

                    //2. Upadate the equivalent plot point
                    DataPoint newPoint;
                    var newX = m_points[err.TargetIndex].Target.Value.ToLocale().Quantity;
                    // Only an error on the channel being shown moves the plotted value; other
                    // channels keep the old Y while X is still refreshed.
                    if( m_points.SelectedChannel == err.ChannelName)
                    {
                        newPoint = new DataPoint(newX, err.Value.ToLocale().Quantity);
                    }
                    else
                    {
                        newPoint = new DataPoint(newX, oldPoint.Y);
                    }
                    // DataPoint is a struct, so the point is replaced by removal and insertion at
                    // the same position rather than edited in place.
                    series.Points.RemoveAt(index - preSeriesCount);
                    series.Points.Insert(index- preSeriesCount, newPoint);
                }
            }

            ResizeTargetAxis();
            UpdateErrorAxisRange();
            PlotModel.InvalidatePlot(false);
        }

        private void PointsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            var points = sender as ObservableCapturePointCollection;

            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                case NotifyCollectionChangedAction.Remove:
                case NotifyCollectionChangedAction.Replace:
                    // Rebinding keeps m_points pointing at the collection that raised the change,
                    // and avoids a second ErrorsChanged subscription.
                    HookupToPropertyChangedForError( points );
                    ResizeTargetAxis();
                    break;
                case NotifyCollectionChangedAction.Reset:
                    HookupToPropertyChangedForError( points );
                    // After a reset the series dictionary and the plot's series list are emptied
                    // together, so run keys are created fresh from new data.
                    PlotModel.Series.Clear();
                    m_series.Clear();
                    PlotModel.Axes.Clear();
                    CreateTargetAxis();
                    ResizeTargetAxis();
                    CreateErrorAxis();
                    // Creating the error axis sets a range from the unit precision; the reset then
                    // recomputes it from the now empty series, which falls back to that same
                    // floor.
                    ResetErrorRange();
                    PlotModel.InvalidatePlot(true);
                    return;
            }
        }

        private void HookupToPropertyChangedForError(ObservableCapturePointCollection points)
        {
            // Detach from any old capture points collection
            if (m_points != null)
            {
                // Detaching first keeps ErrorsChanged from being handled twice when the same
                // collection is hooked again.
                m_points.ErrorsChanged -= points_ErrorsChanged;
            }

            m_points = points;
            m_points.ErrorsChanged += points_ErrorsChanged;
        }

        private void ResizeTargetAxis()
        {
            if (m_targetAxis == null || m_points.TargetUnit == null)
            {
                return;
            }

            m_targetAxis.TitleFormatString = "{0} ({1})";
            m_targetAxis.Unit = m_points.TargetUnit.Symbol;

            if (m_points.Count() == 0)
            {
                return;
            }

            var targets = m_points.Select(p => p.Target.Value.ToLocale().Quantity);
            var max = targets.Max();
            var min = targets.Min();
            
            
            // If the min and max are the same then we want to add some artificial expansion fo the graph
            if(min == max)
            {
                m_targetAxis.Minimum = min - 0.1;
                m_targetAxis.Maximum = max + 0.1;
                m_targetAxis.MajorStep = 1;
                m_targetAxis.MinorStep = 1;
            }
            else
            {
                // Data may not be passed in sequential order so make sure that this is taken into account
                if (max < min)
                {
                    double swap = min;
                    min = max;
                    max = swap;

                }

                m_targetAxis.Minimum = min;
                m_targetAxis.Maximum = max;
            }

            // Single extra line to show where the target value axis sits
            m_targetAxis.ExtraGridlines = new double[] { min };
        }

        /// <summary>
        /// Create the x axis with a padding on each extreme so it isn't touching the edge
        /// of the graph.
        /// </summary>
        private void CreateTargetAxis()
        {
            if (m_points.TargetUnit != null)
            {
                if (m_points.TargetUnit.ParentDimension.Name == "UT_TIME")
                {
                    m_targetAxis = CreateLinearAxisPadded(AxisPosition.Bottom, Properties.Resources.Graph_Time,null);
                }
                else
                {
                    m_targetAxis = CreateLinearAxisPadded(AxisPosition.Bottom, Properties.Resources.Graph_Target, null);
                    
                }
                
                m_targetAxis.IsPanEnabled = false;
                m_targetAxis.IsZoomEnabled = false;
                m_targetAxis.TitleFormatString = "{0} ({1})";
                m_targetAxis.Unit = m_points.TargetUnit.Symbol;
                m_targetAxis.AxisTitleDistance = 2.0;
                PlotModel.Axes.Add(m_targetAxis);
            }
        }

        /// <summary>
        /// Create the y axis without padding
        /// </summary>
        private void CreateErrorAxis()
        {
            //Create the error axis on the left of the graph
            if (m_points.ErrorUnit != null)
            {
                m_errorAxis = CreateLinearAxisPadded(AxisPosition.Left, Properties.Resources.Graph_Error, null);
                m_errorAxis.IsPanEnabled = false;
                m_errorAxis.IsZoomEnabled = false;
                // A one-element array holds 0.0, so an extra gridline marks zero error.
                m_errorAxis.ExtraGridlines = new double[1];
                m_errorAxis.AxislineThickness = 1;
                // Starts the range at one precision step, e.g. precision 2 gives ±0.01.
                m_errorRange = Math.Pow(10, -m_points.ErrorUnit.DefaultPrecision);
                m_errorAxis.StringFormat = CalculateErrorAxisStringFormat(m_errorRange);
                m_errorAxis.Minimum = -m_errorRange;
                m_errorAxis.Maximum = m_errorRange;
                m_errorAxis.MajorStep = m_errorRange;
                m_errorAxis.MinorStep = m_errorRange;
                m_errorAxis.TitleFormatString = "{0} ({1})";
                m_errorAxis.Unit = m_points.ErrorUnit.Symbol;

                PlotModel.Axes.Add(m_errorAxis);
            }
        }

        /// <summary>
        /// Creates a linear axis which doesn't cover the full extents of the graph
        /// </summary>
        /// <param name="position">The position on the graph for the axis</param>
        /// <param name="name">The name to assign to the axis</param>
        /// <returns>The created axis</returns>
        private Axis CreateLinearAxisPadded(AxisPosition position, string name, string unit)
        {
            var axis = new LinearAxis();
            
            axis.Position = position;
            axis.Title = name;
            axis.AxislineThickness = 1;
            axis.MajorGridlineStyle = LineStyle.None;
            axis.ExtraGridlineColor = m_foregroundColor;
            axis.ExtraGridlineThickness = 1;
            axis.TicklineColor = m_foregroundColor;
            axis.MinimumPadding = 0.2;
            axis.MaximumPadding = 0.2;
            axis.MajorGridlineColor = m_foregroundColor;
            axis.MinorGridlineColor = m_foregroundColor;
            axis.Unit = unit;
            axis.ClipTitle = false;
            axis.MinorTickSize = 0;
            axis.TickStyle = TickStyle.Inside;
            //Add a key so that we don't try to resize the axis when we add the auto generated axis just before plotting
            axis.Key = name;
            axis.TitleFormatString = "{0} ({1})";
            axis.ExtraGridlines = new double[1];

            return axis;
        }

        private void UpdatePlot(ObservableCapturePointCollection capturePoints)
        {
            if (capturePoints == null || capturePoints.Count() == 0)
            {
                return;
            }

            if (m_points.TargetUnit.ParentDimension.Name == "UT_TIME")
            {
                //For time based targets just create a single series with all the data ignoring approach direction
                AddRunAsSeries("TimeBased", capturePoints);
            }
            else
            {
                //Targeted capture, so we may have capture points in multiple runs
                var capturePointsByRun = capturePoints
                    .Where(p => p.Errors.Count > 0) //Only attempt to plot valid data
                    .GroupBy(p => p.Target.RunIndex)
                    .Select(run => run);
                foreach (var run in capturePointsByRun)
                {
                    //Add each run using the key of <RunIndex>:<ApproachDirection>.  Can't seem to work out an easy way
                    //to do this using the linq functions, so we iterate instead
                    if (capturePoints[0].Target.ApproachDirection == ApproachDirectionKind.Forward)
                    {
                        //Forward first normally
                        AddRunAsSeries(run.Key + ":+", ApproachDirectionKind.Forward, run.ToList());
                        AddRunAsSeries(run.Key + ":-", ApproachDirectionKind.Reverse, run.ToList());
                    }
                    else
                    {
                        //Reverse
                        AddRunAsSeries(run.Key + ":-", ApproachDirectionKind.Reverse, run.ToList());
                        AddRunAsSeries(run.Key + ":+", ApproachDirectionKind.Forward, run.ToList());
                    }
                    
                }
                //if no data points clear previous plot
                if (capturePointsByRun.Count() == 0)
                {
                    ClearPlot();
                }
            }

            ResizeTargetAxis();
            
            PlotModel.InvalidatePlot(true);
        }

        private void ClearPlot()
        {
            foreach(LineSeries series in PlotModel.Series)
            {
                if (series.Points.Count> 0)
                {
                    series.Points.Clear();
                }
            }
        }

        private void AddRunAsSeries(string runKey, ApproachDirectionKind approachDirection, IEnumerable<ObservableCapturePoint> runCapturePoints)
        {
            List<DataPoint> points = new List<DataPoint>();
            foreach (var invalidPoint in runCapturePoints)
            {
                //Only plot points with in the correct direction and that haven't timed out
                if (invalidPoint.Target.ApproachDirection == approachDirection)
                {
                    ChannelError data = invalidPoint.Errors.FirstOrDefault(x => !x.IsMissed && x.ChannelName == m_points.SelectedChannel);
                    if (data != null)
                    {
                        // ISO 10360 Specific Changes - No plotting points unless they are target's or the first base point
                        if (!m_points.IsIso10360 || IsIso10360FirstBasePoint(invalidPoint.Target.TargetIndex) || IsIso10360TargetPoint(invalidPoint.Target.TargetIndex))
                        {
                            points.Add(new DataPoint(invalidPoint.Target.Value.ToLocale().Quantity, data.Value.ToLocale().Quantity));
                        }
                    }
                }
            }

            if (points.Count() > 0)
            {
                //Create a series or reuse the current series
                CurrentSeries = GetSeries(runKey) as LineSeries;

                // Starts from the series' current length so only points not yet plotted are
                // appended; a run that already has more points than this pass produced gets
                // nothing added.
                for (int i = CurrentSeries.Points.Count; i < points.Count(); ++i)
                {
                    DataPoint point = points.ElementAt(i);
                    CurrentSeries.Points.Add(point);
                    UpdateErrorAxisRange(point.Y);
                }
            }
        }

        private void AddRunAsSeries(string runKey, IEnumerable<ObservableCapturePoint> runCapturePoints)
        {
            List<DataPoint> points = new List<DataPoint>();
            foreach (var invalidPoint in runCapturePoints)
            {
                ChannelError data = invalidPoint.Errors.FirstOrDefault(x => !x.IsMissed && x.ChannelName == m_points.SelectedChannel);
                if (data != null)
                {
                    if(!m_points.IsIso10360 || IsIso10360FirstBasePoint(invalidPoint.Target.TargetIndex)  || IsIso10360TargetPoint(invalidPoint.Target.TargetIndex))
                    {
                        points.Add(new DataPoint(invalidPoint.Target.Value.ToLocale().Quantity, data.Value.ToLocale().Quantity));
                    }
                }
            }

            if (points.Count() > 0)
            {
                //Create a series or reuse the current series
                CurrentSeries = GetSeries(runKey) as LineSeries;

                for (int i = CurrentSeries.Points.Count; i < points.Count(); ++i)
                {
                    DataPoint point = points.ElementAt(i);
                    CurrentSeries.Points.Add(point);
                    UpdateErrorAxisRange(point.Y);
                }
            }
        }

        private static bool IsStrightnessChannel(ChannelError x)
        {
            // Reads characters 0, 1 and 2, so a channel name shorter than three characters throws
            // here.
            var axisAttr = x.ChannelName.Substring(0, 1);
            var firstAxisAttr = x.ChannelName.Substring(2, 1);
            var typeOfX = x.ChannelName.Substring(1, 1);
            //return not linear or angular and type of x or y
            return axisAttr != firstAxisAttr && typeOfX == "T";
        }

        private static bool IsLinearChannel(ChannelError x)
        {
            var axisAttr = x.ChannelName.Substring(0, 1);
            // A linear channel name repeats its first letter around a "T", three characters in
            // all.
            var linearKey = axisAttr + "T" + axisAttr;
            return x.ChannelName == linearKey;
        }

        private static bool IsAngularChannel(ChannelError x)
        {
            var axisAttr = x.ChannelName.Substring(0, 1);
            var firstAxisAttr = x.ChannelName.Substring(2, 1);
            var typeOfX = x.ChannelName.Substring(1, 1);
            //return not linear or angular and type of x or y
            return axisAttr != firstAxisAttr && typeOfX == "R";
        }

        // ISO 10360 Specific Changes
        private static bool IsIso10360FirstBasePoint(int i)
        {
            return i == 0;
        }

        // ISO 10360 Specific Changes
        private static bool IsIso10360TargetPoint(int i)
        {
            // Only odd numbers count as target points, so index 0 passes only through the
            // first-base-point test.
            return i % 2 == 1; //only odd numbers are target points
        }

        private DataPointSeries GetSeries(string runKey)
        {
            
            if (!m_series.ContainsKey(runKey))
            {
                var color = m_primaryLineColor;
                // Outside ISO 10360 mode the colour alternates with the number of series already
                // created, so odd positions get the secondary colour.
                if (!m_points.IsIso10360 && m_series.Keys.Count %2 ==1)
                {
                    //new set of runs so use secondary color // within a run alternate both colours
                    color = m_secondaryLineColor;
                }

                CreateSeries(runKey, color);
            }

            return m_series[runKey];
        }

        /// <summary>
        /// Creates a new series 
        /// </summary>
        /// <returns></returns>
        public DataPointSeries CreateSeries(string key, OxyColor color)
        {
            LineSeries series = new LineSeries
            {
                Color = color,
                MarkerFill = m_markerColor,
                MarkerType = MarkerType.Circle,
                CanTrackerInterpolatePoints = false
            };
            
            m_series.Add(key, series);
            PlotModel.Series.Add(series);
            return series;
        }

        /// <summary>
        /// Check if we need to change the range of the error axis
        /// </summary>
        /// <param name="value">The new value to check against</param>
        private void UpdateErrorAxisRange(double value)
        {
            if (double.IsNaN(value))
            {
                return;
            }
            
            // Only widens the range: the larger of the current range and this point's magnitude is
            // kept, so the axis never shrinks while points are added. ResetErrorRange is the path
            // that lets it shrink.
            UpdateErrorAxis(Math.Max(m_errorRange, Math.Abs(value)));
        }

        /// <summary>
        /// Updates the range of the error axis, and ensures it's onthe prefefined scale
        /// </summary>
        private void UpdateErrorAxisRange()
        {
            // Both start at zero so the span always includes zero; an all-positive set still gives
            // a range equal to its largest value.
            double maxRange = 0;
            double minRange = 0;
            foreach (var series in m_series)
            {
                if(series.Value != null && series.Value.Points != null && series.Value.Points.Count > 0)
                {
                    maxRange = Math.Max(series.Value.Points.Max(x => x.Y), maxRange);
                    minRange = Math.Min(series.Value.Points.Min(x => x.Y), minRange);
                }
                
            }

            // The larger magnitude of the two extremes sets the symmetric range, e.g. max 0.3 and
            // min -0.8 give 0.8, then 1 after snapping.
            UpdateErrorAxis(Math.Max(maxRange, Math.Abs(minRange)));
        }

        /// <summary>
        /// Updates the error axis with a new error range
        /// </summary>
        /// <param name="errorRange">The error range to use</param>
        private void UpdateErrorAxis(double errorRange)
        {
            // The error range is never allowed below one step of the unit's default precision, so
            // a precision of 3 gives a floor of 0.001 even when every error is zero.
            if (errorRange < Math.Pow(10, -m_points.ErrorUnit.DefaultPrecision))
            {
                errorRange = Math.Pow(10, -m_points.ErrorUnit.DefaultPrecision);
            }

            // The axis is symmetric about zero with a single major step equal to the range, so
            // only -range, 0 and +range are labelled.
            m_errorRange = FindNearestScaleValue(errorRange, 0);
            m_errorAxis.StringFormat = CalculateErrorAxisStringFormat(m_errorRange);
            m_errorAxis.Minimum = -m_errorRange;
            m_errorAxis.Maximum = m_errorRange;
            m_errorAxis.MajorStep = m_errorRange;
            m_errorAxis.MinorStep = m_errorRange;
        }

        /// <summary>
        /// Recursive function to find the nearest power of 10 range greater than or equal
        /// to the max error value that we wish to plot
        /// </summary>
        /// <param name="value">The value to compare against the ranges</param>
        /// <param name="pow">The power of 10</param>
        /// <returns>The error range to use for the ange from 0</returns>
        private static double FindNearestScaleValue(double value, int pow)
        {
            // Picks the smallest 1-2-5 step at or above the value, searching powers of ten both
            // ways. Example: 0.37 recurses to pow -1 (0.37 is over 0.1, under 0.2? no, over 0.2
            // and under 0.5) and returns 0.5; 3 returns 5; 12 returns 20.
            double scaleOne = 1;
            double scaleTwo = 2;
            double scaleThree = 5;
            
            // Values at or below 10^pow either snap to 10^pow when they are at least half of it,
            // or move one decade down. Example: 0.6 with pow 0 returns 1 because 0.6 is at least
            // 0.5.
            if (value <= scaleOne * Math.Pow(10, pow))
            {
                if(value >= scaleThree * Math.Pow(10, pow - 1))
                {
                    return scaleOne * Math.Pow(10, pow);
                }

                // A value of zero or below never reaches the half-step test, so this recursion
                // does not end; UpdateErrorAxis raises the input to at least one precision step
                // first.
                return FindNearestScaleValue(value, pow - 1);
            }

            if (value <= scaleTwo * Math.Pow(10, pow))
            {
                return scaleTwo * Math.Pow(10, pow);
            }

            if (value <= scaleThree * Math.Pow(10, pow))
            {
                return scaleThree * Math.Pow(10, pow);
            }

            // Above 5 * 10^pow the search moves one decade up, so 7 at pow 0 returns 10 on the
            // next call.
            return FindNearestScaleValue(value, pow + 1);
        }

        /// <summary>
        /// Calculate the format for the error axis.
        /// </summary>
        /// <param name="precision">The precision we wish to use</param>
        /// <returns>The formatting to be used for the axis</returns>
        private static string CalculateErrorAxisStringFormat(double precision)
        {
            // Positive/negative number with a minimum of 0.1um precision
            if (precision < 0.0001)
            {
                return "+#.#e-0;-#.#e-0;0";
            }
            if (precision < 0.001)
            {
                return "+0.0000;-0.0000;0";
            }
            if (precision < 0.01)
            {
                return "+0.000;-0.000;0";
            }
            if (precision < 0.1)
            {
                return "+0.00;-0.00;0";
            }
            if (precision < 1)
            {
                return "+0.0;-0.0;0";
            }
            return "+0;-0;0";
        }

        #endregion
    }
}
