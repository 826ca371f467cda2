/*
 * Keeps an OxyPlot PlotModel in step with a set of graph series, axes, annotations and style
 * manipulators for a WPF graph control. Most state changes rebuild a fresh model through
 * UpdateGraph, which gathers the stored axes, colour scheme, series and annotations, runs the
 * manipulators and swaps the result into GraphData, while the visibility commands and SwitchStyle
 * edit the current model and only redraw. Each added series widens running data extents that drive
 * the axis bounds in automatic mode; manual mode takes bounds from GraphConfigurationService.
 * Options are read from that service at construction and, when an event aggregator is given, again
 * on every GraphControlOptionsChanged event.
 */
#pragma warning disable 1591
namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Input;

    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;

    using OxyPlot;
    using OxyPlot.Annotations;
    using OxyPlot.Axes;
    using OxyPlot.Legends;
    using OxyPlot.Series;

    using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;

    public class GraphControlViewModel : BindableBase
    {
        /// <summary>
        /// Bounds derived from the data extents by SetDefaultsGraphBounds and written to the axes
        /// only when a scale mode is automatic; the X pair is widened there, the Y pair later by
        /// SetYAxisGraphBounds.
        /// </summary>
        private double m_actualXmax;

        private double m_actualXmin;

        private double m_actualYmax;

        private double m_actualYmin;

        /// <summary>
        /// Kept across rebuilds: every UpdateGraph adds each entry to the new model, and Reset
        /// leaves the list as it is.
        /// </summary>
        private List<LineAnnotation> m_annotations;

        /// <summary>
        /// False until the first options-changed event; while false, AddSeries leaves automatic
        /// bounds alone and only the manual overrides apply.
        /// </summary>
        private bool m_defaultsStored;

        private IEventAggregator m_eventAggregator;

        /// <summary>
        /// Keyed by StyleKey; each rebuild and each options change runs every entry's
        /// ApplyStyleChanges in dictionary order.
        /// </summary>
        private Dictionary<string, IGraphPropertyManipulators> m_graphPropertyManipulators;

        private int m_lineSize;

        private PlotModel m_plot;

        /// <summary>
        /// Backing field for BWMode; when true, rebuilds use the black-and-white palette and remove
        /// series colours.
        /// </summary>
        private bool m_reverseMode;

        /// <summary>
        /// View over a List of IGraphSeries; it is the source of series for every rebuild and for
        /// the visibility commands.
        /// </summary>
        private System.Windows.Data.ListCollectionView m_series;

        private bool m_showExponentialScale;

        private bool m_showGrid;

        private bool m_showLegend;

        private string m_title;

        /// <summary>
        /// Running extents over every point of every series added since construction or Reset. They
        /// start at opposite extremes, max at double.MinValue and min at double.MaxValue, so the
        /// first point replaces both.
        /// </summary>
        private double m_xDataMax;

        private double m_xDataMin;

        private double m_yDataMax;

        private double m_yDataMin;

        /// <summary>
        /// Marked obsolete with the error flag, so any call to this constructor fails to compile
        /// and callers must use the culture overload.
        /// </summary>
        [Obsolete("Please use the one with CultureInfo param. Its safer for localisation.", true)]
        public GraphControlViewModel(IEventAggregator eventAggregator = null)
        {
            m_eventAggregator = eventAggregator;
            Initialise();
        }

        /// <summary>
        /// Culture is assigned after Initialise, so the models built while initialising carry none;
        /// the culture reaches GraphData at the next UpdateGraph.
        /// </summary>
        public GraphControlViewModel(CultureInfo culture, IEventAggregator eventAggregator = null)
        {
            m_eventAggregator = eventAggregator;
            Initialise();
            Culture = culture;
        }

        public bool BWMode
        {
            get
            {
                return m_reverseMode;
            }

            // Rebuilds with colour changes, so every series has its colour removed or restored and
            // its size reapplied. No change notice is raised here; SetGraphProperties raises it.
            set
            {
                m_reverseMode = value;
                UpdateGraph();
            }
        }

        public CultureInfo Culture { get; set; }

        public ICommand CustomizeGraphCommand { get; private set; }

        public PlotModel GraphData
        {
            get
            {
                return m_plot;
            }

            set
            {
                m_plot = value;
                OnPropertyChanged(() => GraphData);
            }
        }

        public Dictionary<string, IGraphPropertyManipulators> GraphStyleManipulators
        {
            get
            {
                return m_graphPropertyManipulators;
            }
        }

        public ICommand InvertSelection { get; private set; }

        public int LineSize
        {
            get
            {
                return m_lineSize;
            }

            set
            {
                // Only 0, 1 and 2 are accepted; any other value, such as 3 or -1, is dropped
                // without notice and the old size stays. The notice raised is for Series, not for
                // LineSize.
                if (value < 3 && value >= 0)
                {
                    m_lineSize = value;
                    UpdateLineSizeInSeries();
                    OnPropertyChanged(() => Series);
                }
            }
        }

        public ICommand SaveImage { get; private set; }

        public ICommand SelectAll { get; private set; }

        public ICommand SelectAllForward { get; private set; }

        public ICommand SelectAllReverse { get; private set; }

        public System.Windows.Data.ListCollectionView Series
        {
            get
            {
                return m_series;
            }

            set
            {
                m_series = value;
                OnPropertyChanged(() => Series);
            }
        }

        public bool ShowExponentialScale
        {
            get
            {
                return m_showExponentialScale;
            }

            // Passing false leaves series colours and sizes as they are. The Y number format is
            // not set by the rebuild; it follows this flag only when Y axes are added and when Y
            // bounds are applied.
            set
            {
                m_showExponentialScale = value;
                UpdateGraph(false);
            }
        }

        public bool ShowGrid
        {
            get
            {
                return m_showGrid;
            }

            // ApplyAxisStyle reads the flag during the rebuild and switches the gridline styles of
            // every stored axis.
            set
            {
                m_showGrid = value;
                UpdateGraph(false);
            }
        }

        public bool ShowLegend
        {
            get
            {
                return m_showLegend;
            }

            // The rebuild copies the flag into IsLegendVisible on the new model.
            set
            {
                m_showLegend = value;
                UpdateGraph(false);
            }
        }

        public string Title
        {
            get
            {
                return m_title;
            }

            set
            {
                // The field is set before the rebuild because GetNewPlotModel copies it onto the
                // new model; this rebuild also reapplies series colours.
                m_title = value;
                UpdateGraph();
                OnPropertyChanged(() => Title);
            }
        }

        /// <summary>
        /// Axes are created by the AddXAxis and AddYAxis methods and reused by every rebuilt model,
        /// so bounds and styles set on them carry across rebuilds until Reset clears the lists.
        /// </summary>
        public List<Axis> XAxes { get; private set; }

        public List<Axis> YAxes { get; private set; }


        public void AddAnnotation(LineAnnotation lineAnnotation)
        {
            // The annotation reaches the plot only at the next UpdateGraph; the current model is
            // not touched.
            m_annotations.Add(lineAnnotation);
        }

        public void AddGraphPropertyManipulators(IGraphPropertyManipulators styleManipulator)
        {
            // The first manipulator for a StyleKey wins; a later one with the same key is ignored
            // rather than replacing it.
            if (!m_graphPropertyManipulators.ContainsKey(styleManipulator.StyleKey))
            {
                m_graphPropertyManipulators.Add(styleManipulator.StyleKey, styleManipulator);
            }
        }

        public void AddSeries(IGraphSeries series)
        {
            // AddNewItem on a ListCollectionView leaves a pending add transaction open, so it is
            // committed straight away.
            Series.AddNewItem(series);
            Series.CommitNew();
            // The series also goes straight into the current model so it shows without a rebuild;
            // InvalidatePlot(true) makes OxyPlot re-read its points.
            GraphData.Series.Add(series as Series);
            GraphData.InvalidatePlot(true);
            // Extents only grow: a series spanning x 1..3 after one spanning x 0..2 leaves the X
            // extents at 0..3.
            FindDataMaxMinValues(series);

            // Automatic bounds are recomputed only once an options change has stored the defaults.
            // default(AxisScale) is passed because the manual branch, the only reader of that
            // argument, cannot run inside these automatic-mode checks.
            if (m_defaultsStored)
            {
                SetDefaultsGraphBounds();

                if (GraphConfigurationService.GetInstance().XAxisScaleMode == AxisScaleMode.Automatic && XAxes.Count > 0)
                {
                    SetXAxisGraphBounds(GraphConfigurationService.GetInstance(), default(AxisScale));
                }

                if (GraphConfigurationService.GetInstance().YAxisScaleMode == AxisScaleMode.Automatic)
                {
                    SetYAxisGraphBounds(GraphConfigurationService.GetInstance(), default(AxisScale));
                }
            }

            //override the graph bounds for limits
            if (GraphConfigurationService.GetInstance().XAxisScaleMode != AxisScaleMode.Automatic && XAxes.Count > 0)
            {
                // In manual mode the configured scale is applied on every add, even before
                // defaults are stored; only the first X axis is bounded, while every Y axis gets
                // the same range.
                XAxes[0].Maximum = GraphConfigurationService.GetInstance().XAxisScale.MaxValue;
                XAxes[0].Minimum = GraphConfigurationService.GetInstance().XAxisScale.MinValue;
            }

            if (GraphConfigurationService.GetInstance().YAxisScaleMode != AxisScaleMode.Automatic && YAxes.Count > 0)
            {
                for (int axis = 0; axis < YAxes.Count; axis++)
                {
                    YAxes[axis].Maximum = GraphConfigurationService.GetInstance().YAxisScale.MaxValue;
                    YAxes[axis].Minimum = GraphConfigurationService.GetInstance().YAxisScale.MinValue;
                }
            }
        }

        public void AddXAxis(Axis axisVal, string key, bool showGrid = false)
        {
            OxyColor axisColor = Convert(GraphStyle.GetInstance().StyleItems.AxesColour);
            OxyColor majGridColor = Convert(GraphStyle.GetInstance().StyleItems.MajGridColour);
            OxyColor minGridColor = Convert(GraphStyle.GetInstance().StyleItems.MinGridColour);
            // Padding is a fraction of the axis range, so 0.0001 keeps the data almost flush with
            // the plot edges; the axis is only stored in XAxes and appears at the next rebuild.
            axisVal.MinimumPadding = 0.0001;
            axisVal.MaximumPadding = 0.0001;

            if (axisVal is Axis)
            {
                Axis linearAxis = axisVal as Axis;

                // Gridline colours come from the shared GraphStyle and are set only when showGrid
                // is true.
                if (showGrid)
                {
                    linearAxis.MajorGridlineStyle = LineStyle.Solid;
                    linearAxis.MajorGridlineColor = majGridColor;
                    linearAxis.MinorGridlineStyle = LineStyle.Solid;
                    linearAxis.MinorGridlineColor = minGridColor;
                }

                // Series refer to an axis by this key, so it must match the axis key a series is
                // given.
                linearAxis.Key = key;
                XAxes.Add(linearAxis);
            }
        }

        public void AddXAxis(string name, string unit, string key, AxisPosition pos = AxisPosition.Bottom, bool showGrid = false)
        {
            OxyColor axisColor = Convert(GraphStyle.GetInstance().StyleItems.AxesColour);
            OxyColor majGridColor = Convert(GraphStyle.GetInstance().StyleItems.MajGridColour);
            OxyColor minGridColor = Convert(GraphStyle.GetInstance().StyleItems.MinGridColour);

            // Builds a linear axis styled from GraphStyle; it is only stored in XAxes and appears
            // on the plot at the next rebuild.
            LinearAxis xAxis = new LinearAxis()
                                   {
                                       Title = name,
                                       Position = pos,
                                       TicklineColor = axisColor,
                                       Unit = unit,

                                       ClipTitle = false                                 
                                   };
            xAxis.MinimumPadding = 0.0001;
            xAxis.MaximumPadding = 0.0001;

            // The colours set here persist, but ApplyAxisStyle resets the line styles from
            // ShowGrid on each rebuild, so showGrid only decides whether the colours are set.
            if (showGrid)
            {
                xAxis.MajorGridlineStyle = LineStyle.Solid;
                xAxis.MajorGridlineColor = majGridColor;
                xAxis.MinorGridlineStyle = LineStyle.Solid;
                xAxis.MinorGridlineColor = minGridColor;
            }

            xAxis.Key = key;
            XAxes.Add(xAxis);
        }

        public void AddYAxis(string name, string unit, string key, AxisPosition pos = AxisPosition.Left, bool showGrid = false)
        {
            OxyColor axisColor = Convert(GraphStyle.GetInstance().StyleItems.AxesColour);
            OxyColor majGridColor = Convert(GraphStyle.GetInstance().StyleItems.MajGridColour);
            OxyColor minGridColor = Convert(GraphStyle.GetInstance().StyleItems.MinGridColour);

            LinearAxis yAxis = new LinearAxis()
                                   {
                                       Title = name,
                                       Position = pos,
                                       TicklineColor = axisColor,
                                       Unit = unit,

                                       ClipTitle = false                                 };
            
            // Format "E" writes numbers in .NET exponential notation, e.g. 1234.5 as
            // 1.234500E+003; null leaves the axis on its default formatting.
            if (ShowExponentialScale)
            {
                yAxis.StringFormat = "E";
            }
            else
            {
                yAxis.StringFormat = null;
            }

            if (showGrid)
            {
                yAxis.MajorGridlineStyle = LineStyle.Solid;
                yAxis.MajorGridlineColor = majGridColor;
                yAxis.MinorGridlineStyle = LineStyle.Solid;
                yAxis.MinorGridlineColor = minGridColor;
            }

            // Y axes get 0.2 padding, a fifth of the range on each side, against almost none on X
            // axes.
            yAxis.MinimumPadding = 0.2;
            yAxis.MaximumPadding = 0.2;
            yAxis.Key = key;
            YAxes.Add(yAxis);
        }

        /// <summary>
        /// Variant for axes that share the plot area: StartPosition and EndPosition are fractions
        /// of the area's length, so 0 to 0.5 gives the axis half of it, and IntervalLength sets the
        /// major tick spacing in screen units. No padding is set here, so OxyPlot's defaults apply.
        /// </summary>
        public void AddYAxis(string name, string unit, string key, AxisPosition pos, bool showGrid, double startPos, double endPos, double interval)
        {
            OxyColor axisColor = Convert(GraphStyle.GetInstance().StyleItems.AxesColour);
            OxyColor majGridColor = Convert(GraphStyle.GetInstance().StyleItems.MajGridColour);
            OxyColor minGridColor = Convert(GraphStyle.GetInstance().StyleItems.MinGridColour);

            LinearAxis yAxis = new LinearAxis()
            {
                Title = name,
                Position = pos,
                TicklineColor = axisColor,
                Unit = unit,
                ClipTitle = false
            };

            if (ShowExponentialScale)
            {
                yAxis.StringFormat = "E";
            }
            else
            {
                yAxis.StringFormat = null;
            }

            if (showGrid)
            {
                yAxis.MajorGridlineStyle = LineStyle.Solid;
                yAxis.MajorGridlineColor = majGridColor;
                yAxis.MinorGridlineStyle = LineStyle.Solid;
                yAxis.MinorGridlineColor = minGridColor;
            }

            yAxis.StartPosition = startPos;
            yAxis.EndPosition = endPos;
            yAxis.IntervalLength = interval;
            yAxis.Key = key;
            YAxes.Add(yAxis);
        }

        public IGraphSeries GetItem(int index)
        {
            // Returns null only when the view is empty; on a non-empty view an index outside
            // 0..Count-1 reaches GetItemAt, which throws. GetGraphSeries returns null for an index
            // past the end instead.
            if (m_series.Count > 0)
            {
                return m_series.GetItemAt(index) as IGraphSeries;
            }
            return null;
        }

        public void Reset()
        {
            // Clears data extents, series, manipulators and axes, then rebuilds an empty model.
            // Annotations, m_defaultsStored and the actual bounds are kept. The new view goes into
            // the field without a notice; the Series notice in UpdateGraph refreshes bindings.
            m_xDataMax = double.MinValue;
            m_xDataMin = double.MaxValue;
            m_yDataMax = double.MinValue;
            m_yDataMin = double.MaxValue;

            m_series = new System.Windows.Data.ListCollectionView(new List<IGraphSeries>());
            m_graphPropertyManipulators = new Dictionary<string, IGraphPropertyManipulators>();

            XAxes.Clear();
            YAxes.Clear();
            UpdateGraph();
        }

        public void SwitchStyle(Styles styleName)
        {
            // Edits the current model in place, except for Black in reverse mode, which rebuilds
            // through UpdateGraph. White in reverse mode keeps the black-and-white palette with
            // black text and ticks; every other combination, Styles.BWMode included, goes to
            // SetGraphDataDependingOnStyleName.
            if (m_reverseMode && styleName == Styles.White)
            {
                this.GraphData.DefaultColors = new List<OxyColor>(BrushPalette.OxyBlackAndWhitePalette);
                this.GraphData.PlotAreaBorderColor = OxyColors.Black;
                this.GraphData.Legend().LegendTextColor = OxyColors.Black;
                this.GraphData.Legend().LegendPlacement = LegendPlacement.Outside;
                this.GraphData.TextColor = OxyColors.Black;

                for (int i = 0; i < GraphData.Axes.Count; ++i)
                {
                    GraphData.Axes[i].TicklineColor = OxyColors.Black;
                }
            }
            else if (m_reverseMode && styleName == Styles.Black)
            {
                UpdateGraph();
            }
            else
            {
                this.SetGraphDataDependingOnStyleName(styleName);
            }

            // false redraws without re-reading series data, since only colours changed.
            GraphData.InvalidatePlot(false);
        }

        public void UpdateGraph(bool colorChanges = true)
        {
            // Builds a new model from stored state rather than editing GraphData: axes, zero line,
            // colour scheme, series, annotations, then manipulators, and only then the swap. The
            // manipulators receive this view model and run while GraphData still refers to the
            // previous model.
            PlotModel plot = GetNewPlotModel();
            plot.Culture = Culture;
            // The zero line is set on the shared Y axes, which GetNewPlotModel has already added
            // to plot, so it shows on this model.
            AddZeroLineAnnotation(plot);

            // Reverse mode uses the black-and-white palette, the default colour for text, legend
            // and border, and white tick lines; colour mode uses the colour palette and the
            // default colour for ticks too.
            if (m_reverseMode)
            {
                plot.DefaultColors = new List<OxyColor>(BrushPalette.OxyBlackAndWhitePalette);
                plot.PlotAreaBorderColor =
                    ConvertToDefault(
                        GraphStyle.GetInstance().StyleItems.DefaultColour);
                plot.Legend().LegendTextColor =
                    ConvertToDefault(
                        GraphStyle.GetInstance().StyleItems.DefaultColour);
                plot.Legend().LegendPlacement = LegendPlacement.Outside;
                plot.TextColor =
                    ConvertToDefault(
                        GraphStyle.GetInstance().StyleItems.DefaultColour);

                for (int i = 0; i < plot.Axes.Count; ++i)
                {
                    plot.Axes[i].TicklineColor = OxyColors.White;
                }
            }
            else
            {
                plot.DefaultColors = new List<OxyColor>(BrushPalette.OxyColourPalette);
                plot.PlotAreaBorderColor =
                    Convert(
                        GraphStyle.GetInstance().StyleItems.DefaultColour);
                plot.Legend().LegendTextColor =
                    Convert(
                        GraphStyle.GetInstance().StyleItems.DefaultColour);
                plot.Legend().LegendPlacement = LegendPlacement.Outside;
                plot.TextColor =
                    Convert(
                        GraphStyle.GetInstance().StyleItems.DefaultColour);

                for (int i = 0; i < plot.Axes.Count; ++i)
                {
                    plot.Axes[i].TicklineColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
                }
            }

            // colorChanges decides whether series colours and sizes are reset; the series are
            // added either way.
            AddSeriesToGraphPlot(colorChanges, plot);

            foreach (LineAnnotation annotation in m_annotations)
            {
                plot.Annotations.Add(annotation);
            }

            ApplyGraphStyleManipulators();

            // This notice also covers Reset, which replaces the series view without one.
            OnPropertyChanged(() => Series);
            GraphData = plot;
            // true makes OxyPlot read all series data into the new model.
            GraphData.InvalidatePlot(true);
        }

        /// <summary>
        /// Hidden series are added too, so they can be shown again without a rebuild. RemoveColour and RestoreColour are
        /// chosen by monochrome mode, and only when colours are being changed.
        /// </summary>
        private void AddSeriesToGraphPlot(bool colorChanges, PlotModel plot)
        {
            for (int i = 0; i < m_series.Count; i++)
            {
                IGraphSeries currentSeries = m_series.GetItemAt(i) as IGraphSeries;

                if (currentSeries != null)
                {
                    if (colorChanges)
                    {
                        if (m_reverseMode)
                        {
                            currentSeries.RemoveColour();
                        }
                        else
                        {
                            currentSeries.RestoreColour();
                        }

                        // Size is reapplied only on colour rebuilds; the LineSize setter covers
                        // size changes at other times.
                        currentSeries.Size = this.LineSize;
                    }

                    plot.Series.Add(currentSeries as Series);
                }
            }
        }

        private void SetGraphDataDependingOnStyleName(Styles styleName)
        {
            // White gives the colour palette, undefined backgrounds and black text, legend, border
            // and ticks; any other style gives the colour palette, the configured default colour
            // and white ticks. Only GraphData is edited, so the next UpdateGraph replaces these
            // settings.
            if (styleName == Styles.White)
            {
                this.GraphData.DefaultColors = new List<OxyColor>(BrushPalette.OxyColourPalette);
                this.GraphData.PlotAreaBackground = OxyColors.Undefined;
                this.GraphData.Background = OxyColors.Undefined;
                this.GraphData.Legend().LegendBackground = OxyColors.Undefined;
                this.GraphData.Legend().LegendPlacement = LegendPlacement.Outside;
                this.GraphData.TextColor = OxyColors.Black;
                this.GraphData.Legend().LegendTextColor = OxyColors.Black;
                this.GraphData.PlotAreaBorderColor = OxyColors.Black;

                for (int i = 0; i < GraphData.Axes.Count; ++i)
                {
                    GraphData.Axes[i].TicklineColor = OxyColors.Black;
                }
            }
            else
            {
                this.GraphData.DefaultColors = new List<OxyColor>(BrushPalette.OxyColourPalette);
                this.GraphData.PlotAreaBorderColor =
                    this.ConvertToDefault(
                        GraphStyle.GetInstance().StyleItems.DefaultColour);
                this.GraphData.Legend().LegendTextColor =
                    this.ConvertToDefault(
                        GraphStyle.GetInstance().StyleItems.DefaultColour);
                this.GraphData.Legend().LegendPlacement = LegendPlacement.Outside;
                this.GraphData.TextColor =
                    this.ConvertToDefault(
                        GraphStyle.GetInstance().StyleItems.DefaultColour);

                for (int i = 0; i < GraphData.Axes.Count; ++i)
                {
                    GraphData.Axes[i].TicklineColor = OxyColors.White;
                }
            }
        }

        private void AddZeroLineAnnotation(PlotModel plot)
        {
            // A one-element array, whose element defaults to 0, so each Y axis gets one extra
            // gridline at zero, drawn faint black (alpha 60 of 255, thickness 0.8). The settings
            // live on the shared axes and follow them into every rebuilt model.
            double[] values = new double[1];
            foreach (Axis yAxis in YAxes)
            {
                yAxis.ExtraGridlines = null;
                yAxis.ExtraGridlineColor = OxyColor.FromAColor(60, OxyColors.Black);
                yAxis.ExtraGridlineStyle = LineStyle.Solid;
                yAxis.ExtraGridlineThickness = 0.8;
                yAxis.ExtraGridlines = values;
            }
           
        }

        private void ApplyGraphStyleManipulators()
        {
            // Each manipulator receives the whole view model rather than the plot alone.
            foreach (KeyValuePair<string, IGraphPropertyManipulators> manipulator in m_graphPropertyManipulators)
            {
                manipulator.Value.ApplyStyleChanges(this);
            }
        }

        private void ChangeGraphControlOptions(object args)
        {
            // Handler for GraphControlOptionsChanged; its argument is ignored and settings are
            // read from GraphConfigurationService. Axes are reset, SetGraphProperties rebuilds the
            // model through the setters, and only then are bounds written onto the shared axes,
            // which the rebuilt model already holds.
            GraphConfigurationModel graphModel = GraphConfigurationService.GetInstance();

            // Axis.Reset drops any zoom or pan the user applied, so the bounds set below take
            // effect.
            ResetXAxis();
            ResetYAxis();
            SetGraphProperties(graphModel);

            IList<AxisScale> manualAxesScale = GraphConfigurationService.GetManualAxesSettings();
            // FirstOrDefault yields the default value when no manual setting has that key; the
            // result is read only in manual mode.
            AxisScale currentXAxis = manualAxesScale.Where(M => M.Key == "X").FirstOrDefault();
            AxisScale currentYAxis = manualAxesScale.Where(M => M.Key == "Y").FirstOrDefault();

            // The default bounds are first captured on the first options change; AddSeries
            // refreshes them after that.
            if (!m_defaultsStored)
            {
                SetDefaultsGraphBounds();
                m_defaultsStored = true;
            }

            // Only the first X axis gets bounds, so XAxes must hold at least one axis when this
            // runs.
            currentXAxis = SetXAxisGraphBounds(graphModel, currentXAxis);
            currentYAxis = SetYAxisGraphBounds(graphModel, currentYAxis);
            ApplyGraphStyleManipulators();
        }

        private OxyColor Convert(System.Windows.Media.Color color)
        {
            // Copies the four channels of a WPF colour into an OxyColor, e.g. A255 R0 G0 B0 gives
            // opaque black.
            OxyColor oxyColor = OxyColor.FromArgb(color.A, color.R, color.G, color.B);
            return oxyColor;
        }

        private OxyColor ConvertToDefault(System.Windows.Media.Color color)
        {
            // Builds the OxyColor channel for channel, the same way as Convert.
            OxyColor oxyColor = OxyColor.FromArgb(color.A, color.R, color.G, color.B);
            return oxyColor;
        }

        private void FindDataMaxMinValues(IGraphSeries graphSeries)
        {
            // The type checks are separate ifs; a series of any other type is added without
            // changing the extents.
            if (graphSeries is LonsbroughLineSeries)
            {
                SetDataMaxMinValuesFromLineSeries(graphSeries);
            }

            if (graphSeries is LonsbroughAreaSeries)
            {
                SetDataMaxMinValuesFromAreaSeries(graphSeries);
            }

            if (graphSeries is LonsbroughScatterSeries)
            {
                SetDataMaxMinValuesFromScatterSeries(graphSeries);
            }
        }

        private IGraphSeries GetGraphSeries(int index)
        {
            // With 2 series, index 1 passes (2 >= 2) and index 2 fails (2 >= 3 is false), so null
            // is returned.
            if (m_series != null && m_series.Count >= index + 1)
            {
                return m_series.GetItemAt(index) as IGraphSeries;
            }
            return null;
        }

        private PlotModel GetNewPlotModel()
        {
            // Starts a model with legend visibility, title, text and border colours from current
            // state and adds every stored axis; UpdateGraph then overwrites the text and border
            // colours with its colour scheme.
            PlotModel plot = new PlotModel();
            OxyColor TxtColour =
                Convert(GraphStyle.GetInstance().StyleItems.TextColour);
            OxyColor AxisColour =
                Convert(GraphStyle.GetInstance().StyleItems.AxesColour);

            plot.IsLegendVisible = m_showLegend;
            plot.Title = m_title;
            plot.TitleFontSize = 12.0;
            plot.TextColor = TxtColour;
            plot.Legend().LegendPlacement = LegendPlacement.Outside;
            plot.PlotAreaBorderColor = AxisColour;

            ApplyAxisStyle(plot, XAxes);
            ApplyAxisStyle(plot, YAxes);
          
            return plot;
        }

        private void ApplyAxisStyle(PlotModel model, List<Axis> axes)
        {
            // Gridline styles follow ShowGrid on every call, overriding what showGrid chose when
            // the axis was added; gridline colours are left as they were.
            foreach (Axis axis in axes)
            {
                if (!m_showGrid)
                {
                    axis.MinorGridlineStyle = LineStyle.None;
                    axis.MajorGridlineStyle = LineStyle.None;
                }
                else
                {
                    axis.MinorGridlineStyle = LineStyle.Solid;
                    axis.MajorGridlineStyle = LineStyle.Solid;
                }

                model.Axes.Add(axis);
            }
        }

        private void Initialise()
        {
            // Axis lists, extents, model, series view and annotation list must all exist before
            // SetGraphOptions, whose setters run UpdateGraph or UpdateLineSizeInSeries.
            XAxes = new List<Axis>();
            YAxes = new List<Axis>();

            m_xDataMax = double.MinValue;
            m_xDataMin = double.MaxValue;
            m_yDataMax = double.MinValue;
            m_yDataMin = double.MaxValue;

            GraphData = new PlotModel();
            GraphData.DefaultColors = new List<OxyColor>(BrushPalette.OxyColourPalette);

            m_series = new System.Windows.Data.ListCollectionView(new List<IGraphSeries>());
            m_graphPropertyManipulators = new Dictionary<string, IGraphPropertyManipulators>();
            m_series.CurrentChanged += SeriesCurrentChanged;

            // With no aggregator, the options-changed subscription is skipped, and the customise
            // command then does nothing.
            if (m_eventAggregator != null)
            {
                // subscribe to messages
                m_eventAggregator.GetEvent<GraphControlOptionsChanged>().Subscribe(ChangeGraphControlOptions);
            }

            // Each command is a DelegateCommand built from an action alone, so it is always
            // enabled.
            SelectAll = new DelegateCommand(this.SelectAllHandler);
            InvertSelection = new DelegateCommand(this.InvertSelectionHandler);
            SelectAllForward = new DelegateCommand(this.SelectForwardHandler);
            SelectAllReverse = new DelegateCommand(this.SelectReverseHandler);
            SaveImage = new DelegateCommand(this.SaveImageHandler);
            CustomizeGraphCommand = new DelegateCommand(this.ShowCustomizeGraphControl);

            // Created before SetGraphOptions because UpdateGraph iterates it.
            m_annotations = new List<LineAnnotation>();
            SetGraphOptions();
        }

        /// <summary>
        /// These handlers only toggle visibility and redraw the current model. UpdateGraph keeps
        /// hidden series in the model, so they reappear when made visible again.
        /// </summary>
        private void InvertSelectionHandler()
        {
            foreach (object series in m_series)
            {
                IGraphSeries currentSeries = series as IGraphSeries;

                if (currentSeries != null)
                {
                    // Each series flips on its own, so with A shown and B hidden the result is A
                    // hidden and B shown.
                    currentSeries.Visible = !currentSeries.Visible;
                }
            }

            GraphData.InvalidatePlot(false);
        }

        private void ResetXAxis()
        {
            foreach (var axis in XAxes)
            {
                axis.Reset();
            }
        }

        private void ResetYAxis()
        {
            foreach (var axis in YAxes)
            {
                axis.Reset();
            }
        }

        private void SaveImageHandler()
        {
            if (this.GraphData != null)
            {
                // Renders the current model through a temporary 800 by 600 WPF plot control,
                // writes GraphScreenShot.png into the user's Pictures folder, and closes the
                // window in finally even if saving throws. The same file name is used every time.
                OxyPlot.Wpf.Plot plotControl = new OxyPlot.Wpf.Plot();
                plotControl.Model = GraphData;
                System.Windows.Controls.Grid grid = new System.Windows.Controls.Grid();
                plotControl.Width = 800.0;
                plotControl.Height = 600.0;
                System.Windows.Window window = new System.Windows.Window() { Content = grid };
                grid.Children.Add(plotControl);
                // The window is shown so the control gets laid out before the bitmap is saved.
                window.Show();
                try
                {
                    plotControl.SaveBitmap(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), "GraphScreenShot.png"), 0, 0, null);
                }
                finally
                {
                    window.Close();
                }
            }
        }

        private void SelectAllHandler()
        {
            foreach (object series in m_series)
            {
                IGraphSeries currentSeries = series as IGraphSeries;

                if (currentSeries != null)
                {
                    // Every series becomes visible; InvalidatePlot(false) redraws without
                    // re-reading data.
                    currentSeries.Visible = true;
                }
            }

            GraphData.InvalidatePlot(false);
        }

        private void SelectForwardHandler()
        {
            foreach (object series in m_series)
            {
                IGraphSeries currentSeries = series as IGraphSeries;

                if (currentSeries != null)
                {
                    // Series whose Direction is Forward are shown and all others hidden; the view
                    // itself is not filtered.
                    if (currentSeries.Direction == GraphDirectionSense.Forward)
                    {
                        currentSeries.Visible = true;
                    }
                    else
                    {
                        currentSeries.Visible = false;
                    }
                }
            }

            GraphData.InvalidatePlot(false);
        }

        private void SelectReverseHandler()
        {
            foreach (object series in m_series)
            {
                // This handler casts to the GraphSeries class, so items that implement
                // IGraphSeries without being GraphSeries keep their visibility.
                GraphSeries currentSeries = series as GraphSeries;

                if (currentSeries != null)
                {
                    if (currentSeries.Direction == GraphDirectionSense.Reverse)
                    {
                        currentSeries.Visible = true;
                    }
                    else
                    {
                        currentSeries.Visible = false;
                    }
                }
            }

            GraphData.InvalidatePlot(false);
        }

        private void SeriesCurrentChanged(object sender, EventArgs e)
        {
        }

        private void SetDataMaxMinValuesFromAreaSeries(IGraphSeries graphSeries)
        {
            // Area series count both boundaries, Points and Points2; from the starting extremes,
            // points (1,5) and (3,-2) give x 1..3 and y -2..5.
            var lonSeries = graphSeries as LonsbroughAreaSeries;
            var dataPointSeries = lonSeries;

            foreach (DataPoint dataPoint in dataPointSeries.Points)
            {
                m_xDataMax = Math.Max(m_xDataMax, dataPoint.X);
                m_xDataMin = Math.Min(m_xDataMin, dataPoint.X);
                m_yDataMax = Math.Max(m_yDataMax, dataPoint.Y);
                m_yDataMin = Math.Min(m_yDataMin, dataPoint.Y);
            }

            foreach (DataPoint point2 in (graphSeries as LonsbroughAreaSeries).Points2)
            {
                m_xDataMax = Math.Max(m_xDataMax, point2.X);
                m_xDataMin = Math.Min(m_xDataMin, point2.X);
                m_yDataMax = Math.Max(m_yDataMax, point2.Y);
                m_yDataMin = Math.Min(m_yDataMin, point2.Y);
            }
        }

        private void SetDataMaxMinValuesFromLineSeries(IGraphSeries graphSeries)
        {
            var lonSeries = graphSeries as LonsbroughLineSeries;
            var dataPointSeries = lonSeries;

            foreach (DataPoint dataPoint in dataPointSeries.Points)
            {
                m_xDataMax = Math.Max(m_xDataMax, dataPoint.X);
                m_xDataMin = Math.Min(m_xDataMin, dataPoint.X);
                m_yDataMax = Math.Max(m_yDataMax, dataPoint.Y);
                m_yDataMin = Math.Min(m_yDataMin, dataPoint.Y);
            }
        }

        private void SetDataMaxMinValuesFromScatterSeries(IGraphSeries graphSeries)
        {
            var lonSeries = graphSeries as LonsbroughScatterSeries;
            var dataPointSeries = lonSeries;

            // Scatter series hold ScatterPoint values rather than DataPoint, so they need their
            // own loop.
            foreach (ScatterPoint dataPoint in dataPointSeries.Points)
            {
                m_xDataMax = Math.Max(m_xDataMax, dataPoint.X);
                m_xDataMin = Math.Min(m_xDataMin, dataPoint.X);
                m_yDataMax = Math.Max(m_yDataMax, dataPoint.Y);
                m_yDataMin = Math.Min(m_yDataMin, dataPoint.Y);
            }
        }

        private void SetDefaultsGraphBounds()
        {
            // Copies the data extents into the actual bounds; only X is widened here, while
            // SetYAxisGraphBounds widens Y by a share of the span.
            m_actualYmax = double.MinValue;
            m_actualYmin = double.MaxValue;
            m_actualXmax = m_xDataMax;
            m_actualXmin = m_xDataMin;
            m_actualYmax = m_yDataMax;
            m_actualYmin = m_yDataMin;

            // The X bounds are scaled by their own value rather than by the span, so a max of 500
            // becomes 501 and a min of 100 becomes 99.8; for negative values the magnitude is
            // used, so the bounds still move outward.
            m_actualXmax += 0.002 * Math.Abs(m_actualXmax);
            m_actualXmin -= 0.002 * Math.Abs(m_actualXmin);
        }

        private void SetGraphOptions()
        {
            // Reads the options from the service singleton at construction; each assignment goes
            // through its setter and so rebuilds or resizes the plot.
            BWMode = GraphConfigurationService.GetInstance().BwMode;
            ShowGrid = GraphConfigurationService.GetInstance().ShowGrid;
            ShowLegend = GraphConfigurationService.GetInstance().ShowLegend;
            LineSize = GraphConfigurationService.GetInstance().LineSize;
            ShowExponentialScale = GraphConfigurationService.GetInstance().ShowExponentialScale;
        }

        private void SetGraphProperties(GraphConfigurationModel graphModel)
        {
            // Same assignments as SetGraphOptions from a given model, plus change notices, which
            // the BWMode and flag setters do not raise; the four flag setters each rebuild, so one
            // options change rebuilds the model four times.
            BWMode = graphModel.BwMode;
            ShowGrid = graphModel.ShowGrid;
            ShowLegend = graphModel.ShowLegend;
            LineSize = graphModel.LineSize;
            ShowExponentialScale = graphModel.ShowExponentialScale;

            OnPropertyChanged(() => BWMode);
            OnPropertyChanged(() => ShowGrid);
            OnPropertyChanged(() => ShowLegend);
            OnPropertyChanged(() => LineSize);
            OnPropertyChanged(() => ShowExponentialScale);
        }

        private AxisScale SetXAxisGraphBounds(GraphConfigurationModel graphModel, AxisScale currentXAxis)
        {
            // Returns its scale argument unchanged. Automatic mode uses the widened data bounds;
            // otherwise the manual scale's MaxValue and MinValue.
            if (graphModel.XAxisScaleMode == AxisScaleMode.Automatic)
            {
                XAxes[0].Maximum = m_actualXmax;
                XAxes[0].Minimum = m_actualXmin;
            }
            else
            {
                XAxes[0].Maximum = currentXAxis.MaxValue;
                XAxes[0].Minimum = currentXAxis.MinValue;
            }

            return currentXAxis;
        }

        private AxisScale SetYAxisGraphBounds(GraphConfigurationModel graphModel, AxisScale currentYAxis)
        {
            if (graphModel.YAxisScaleMode == AxisScaleMode.Automatic)
            {
                for (int i = 0; i < YAxes.Count; ++i)
                {
                    // A fifth of the span is added on each side: min 0 and max 10 give -2 and 12.
                    // Every Y axis gets the same range, and its number format is refreshed from
                    // ShowExponentialScale.
                    double theMaximum = (m_actualYmax) + 0.2*(m_actualYmax - (m_actualYmin));
                    double theMinimum = (m_actualYmin) - 0.2*((m_actualYmax) - (m_actualYmin));
                    YAxes[i].Maximum = theMaximum;
                    YAxes[i].Minimum = theMinimum;

                    if (this.ShowExponentialScale)
                    {
                        YAxes[i].StringFormat = "E";
                    }
                    else
                    {
                        YAxes[i].StringFormat = null;
                    }
                }
            }
            else
            {
                for (int j = 0; j < YAxes.Count; ++j)
                {
                    YAxes[j].Maximum = currentYAxis.MaxValue;
                    YAxes[j].Minimum = currentYAxis.MinValue;

                    if (this.ShowExponentialScale)
                    {
                        YAxes[j].StringFormat = "E";
                    }
                    else
                    {
                        YAxes[j].StringFormat = null;
                    }
                }
            }

            return currentYAxis;
        }

        private void ShowCustomizeGraphControl()
        {
            if (m_eventAggregator != null)
            {
                // The dictionary itself is passed, not a copy.
                m_eventAggregator.GetEvent<ChangeGraphControlOptions>().Publish(m_graphPropertyManipulators);
            }
        }

        private void UpdateAxes()
        {
            // Edits the current model instead of rebuilding: the border takes the axes colour,
            // then ApplyAxisStyle adds every stored axis to GraphData.
            GraphData.PlotAreaBorderColor = Convert(
                GraphStyle.GetInstance().StyleItems.AxesColour);
            ApplyAxisStyle(GraphData, XAxes);
            ApplyAxisStyle(GraphData, YAxes);
            OnPropertyChanged(() => GraphData);
        }

        private void UpdateLineSizeInSeries()
        {
            if (m_series != null)
            {
                for (int i = 0; i < m_series.Count; ++i)
                {
                    // Sets the size on every series in the view, then redraws without re-reading
                    // data.
                    IGraphSeries iSeries = GetGraphSeries(i);

                    iSeries.Size = m_lineSize;
                }

                this.GraphData.InvalidatePlot(false);
            }
        }

        /// <summary>
        /// No code here tests BWMode by name; SwitchStyle handles it like any style other than
        /// White, which outside reverse mode means like Black.
        /// </summary>
        public enum Styles
        {
            Black,
            White,
            BWMode
        }
    }
}
