/*
 * Shows one channel of an analysis test document as a set of graph series, one per run, on its own
 * y axis, and lets the user apply, undo and combine zero point offset, slope removal and sign
 * inversion. The untouched document is kept in m_test, while every operation works on a cloned
 * working copy (m_testCopyforOperation), and m_testCopy keeps the offset parameters so they can be
 * put back after the working copy is re-cloned. Each change ends in a redraw that rebuilds Runs
 * and Series from either the original or the working copy. Style properties restyle the existing
 * series through UpdateSeries, and the selection commands only toggle series visibility.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using IView = Meltazo.Calibration.Valrevia.Infrastructure.Interfaces.IView;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using CompareModule.Services;

namespace CompareModule.ViewModels
{
    /// <summary>
    /// View model for one channel on the compare graph; raises PropertyChanged so bound graph and
    /// status controls refresh.
    /// </summary>
    public class CompareViewChannel : INotifyPropertyChanged
    {
        #region Global Variables

        /// <summary>
        /// Keys in the result's TestParameters under which zero point offset data is stored;
        /// RemoveOffsetInfo deletes all four, and the presence of KeyZPOffsetPosition is what marks
        /// an offset as applied.
        /// </summary>
        public const string KeyZPOffsetAmount = "Zero_point_offset_amount";
        public const string KeyZPOffsetPosition = "Zero_point_offset_position";
        public const string KeyZPOffsetRun = "Zero_point_offset_run";
        public const string KeyZPOffsetType = "Zero_point_offset_type";

        private readonly IStringService m_stringService;
        /// <summary>
        /// Working copy that slope removal, zero point offset and their undo steps modify; it is
        /// replaced by a fresh clone of m_test whenever an operation has to be rebuilt from
        /// scratch.
        /// </summary>
        private AnalysisTestDocument m_testCopyforOperation;

        /// <summary>
        /// Holds the offset parameters between re-clones; it may be null until an offset has been
        /// applied or a test copy was passed in.
        /// </summary>
        private AnalysisTestDocument m_testCopy;
        /// <summary>
        /// The document as received; redraws without applied operations read from it.
        /// </summary>
        private AnalysisTestDocument m_test;
        private Brush m_color;
        private IUnit m_currentUnit;
        private IEventAggregator m_eventAggregator;
        private string m_invertStatus;
        /// <summary>
        /// Passed to the offset service as its apply flag; true except during
        /// UndoZeroPointOffsetHandler.
        /// </summary>
        private bool m_isApply;
        /// <summary>
        /// Set just before ApplyZeroPointOffset to run the offset without showing its dialog;
        /// ApplyZeroPointOffset resets it to false on every path.
        /// </summary>
        private bool m_isApplyZPOwithOutDialogBox;
        private bool m_isInvertApplied;
        private bool m_isSelected;
        private bool m_isSlopeRemovalApplied;
        private bool m_isZPOApplied;
        private LineStyle m_lineStyle;
        private MarkerType m_markerType;
        private int m_measurementRes;
        private IModalDialogService m_modalService;
        private byte m_opacity;
        /// <summary>
        /// Index into the brush palette for the default colour, and twice the y axis tier.
        /// </summary>
        private int m_posTierHint;
        private ListCollectionView m_series;
        private SlopeRemovalService m_slopeRemovalService;
        private string m_slopeRemovalStatusAvgType;
        private string m_slopeRemovalStatusMethodType;
        private IView m_slopeRemovalView;
        private int m_targetRes;
        private IUnit m_targetUnit;
        private ZeroPointOffsetService m_zpoService;


        private string m_zpoStatus;
        private IView m_zpoView;
        #endregion

        public CompareViewChannel(AnalysisTestDocument test, string channelName, 
            int posTierHint, IUnitService unitService,
            IEventAggregator eventAggregator,
            IModalDialogService mdlService, IView zpoView, IView slopeRemovalView, bool isZpoAppliedAlready,
            AnalysisTestDocument testCopy, IStringService stringService)
        {
            // m_isApply must start true, since only the undo path lowers it.
            m_isApply = true;
            // A no-op handler means PropertyChanged can be raised without a null check, even
            // before any view subscribes.
            PropertyChanged = (c, e) => { };
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(zpoView, "zpoView");
            Guard.ArgumentNotNull(slopeRemovalView, "slopeRemovalView");
            m_stringService = stringService;
            // do some basic error checking/validation
            if (test.TestDoc.Result.Runs.Count == 0)
            {
                // A test with no runs has nothing to plot.
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }

            ChannelInfo channelInfo = test.TestDoc.Channels[channelName];
            m_posTierHint = posTierHint;
            m_opacity = 255;
            // The display name is decoded to the ISO channel naming before being shown.
            DisplayName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channelInfo.DisplayName);
            Name = channelInfo.Name;
            TestName = test.TestDoc.Name;

            m_test = test;

            Machine = test.TestDoc.AxesUnderTest.Machine.Name;

            //Build list of axes.
            AxisName = "";
            // Each axis name is followed by a space, so two axes X and Y give "X Y ".
            foreach (IMachineAxis axis in test.TestDoc.AxesUnderTest.Axes)
            {
                AxisName = AxisName + axis.Name + " ";
            }

            //Set up the y axis
            SetYAxisStyle(test, posTierHint);
            //get display units
            m_currentUnit = SettingsManager.Instance.GetMeasurementUnit(test.TestDoc.Channels[channelName], out m_measurementRes);
            // The target unit and resolution convert the x values; the measurement unit converts
            // the y values.
            m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(test.TestDoc, out m_targetRes);


            YAxis.Unit = m_currentUnit.Symbol;
            // The unit symbol doubles as the axis key, and every series built later links to the
            // axis through it.
            YAxis.Key = m_currentUnit.Symbol;


            

            //Populate ComboBox with user preferred units
            DimensionUnits = new ListCollectionView(unitService.DimensionCatalog.Dimensions[m_currentUnit.ParentDimension.Name].Units.Values.ToList());
            // Picking another unit in the combo box rebuilds the series in that unit.
            DimensionUnits.CurrentChanged += DimensionUnits_CurrentChanged;
            m_zpoView = zpoView;
            m_slopeRemovalView = slopeRemovalView;
            m_eventAggregator = eventAggregator;
            m_modalService = mdlService;

            // Runs after the views, aggregator and dialog service are stored, because it may apply
            // an offset straight away, and it builds the first set of runs.
            GetSettingsFromTestExplorer(channelName, isZpoAppliedAlready, testCopy, channelInfo);

            SelectAllCommand = new DelegateCommand(SelectAllHandler);
            SelectAllForwardCommand = new DelegateCommand(SelectAllForwardHandler);
            SelectAllReverseCommand = new DelegateCommand(SelectAllReverseHandler);
            SelectInvertCommand = new DelegateCommand(SelectInvertHandler);
            // Offset and slope removal are only enabled for tests without the "Incomplete" system
            // tag.
            ZeroPointOffsetCommand = new DelegateCommand(ZeroPointOffsetHandler, CanBeApplied );
            InvertGraphCommand = new DelegateCommand(InvertGraphHandler);
            UndoZeroPointOffsetCommand = new DelegateCommand(UndoZeroPointOffsetHandler);
            SlopeRemovalCommand = new DelegateCommand(SlopeRemovalHandler, CanBeApplied);
            UndoSlopeRemovalCommand = new DelegateCommand(UndoSlopeRemovalHandler);

          
        }
       
        #region Public Propreties
        public AnalysisTestDocument AnalysisTestDocumentWorkingCopy
        {
            get {return m_testCopyforOperation; }
            set{ m_testCopyforOperation = value;}
        }

        public string AxisName{ get; private set; }
        
        /// <summary>
        /// Setting the brush restyles all series and the y axis; only a SolidColorBrush has any
        /// effect.
        /// </summary>
        public Brush Color
        {
            get { return m_color; }
            set
            {
                m_color = value;
                UpdateSeries();
            }
        }

        /// <summary>
        /// Three lines: test name, machine name and the list of axes.
        /// </summary>
        public string Description
        {
            get
            { string description = ""; 
            description = description + m_stringService.GetString("Test").Trim() + ": " + TestName + "\n";
            description = description + m_stringService.GetString("Machine") + ": " + Machine + "\n";
            description = description + m_stringService.GetString("SearchAxis") + ": " + AxisName + "\n";
            return description;
            }
        }

        /// <summary>
        /// Every unit of the current measurement unit's dimension, used as the unit picker.
        /// </summary>
        public ListCollectionView DimensionUnits { get; set; }
        public string DisplayName { get; set; }

       
        public ICommand InvertGraphCommand{ get; private set; }

        public string InvertStatus
        {
            get { return m_invertStatus; }
            set { m_invertStatus = value;
            PropertyChanged(this, new PropertyChangedEventArgs("InvertStatus"));
            }
        }

        public bool IsInvertApplied
        {
            get { return m_isInvertApplied; }
            set { m_isInvertApplied = value;
            PropertyChanged(this, new PropertyChangedEventArgs("IsInvertApplied"));
            }
        }

        /// <summary>
        /// Selecting or clearing the channel shows or hides every run; needs Series to exist
        /// already.
        /// </summary>
        public bool IsSelected
        {
            get { return m_isSelected; }
            set
            {
                m_isSelected = value;
                SelectSeries();
                PropertyChanged(this, new PropertyChangedEventArgs("IsSelected"));
            }
        }

        public bool IsSlopeRemovalApplied
        {
            get { return m_isSlopeRemovalApplied; }
            set
            {
                m_isSlopeRemovalApplied = value;
                PropertyChanged(this, new PropertyChangedEventArgs("IsSlopeRemovalApplied"));
            }
        }

        public bool IsZPOApplied
        {
            get { return m_isZPOApplied; }
            set { m_isZPOApplied = value;
            PropertyChanged(this, new PropertyChangedEventArgs("IsZPOApplied"));
            }
        }

        public LineStyle LineStyle
        {
            get { return m_lineStyle; }
            set
            {
                m_lineStyle = value;
                UpdateSeries();
            }
        }

        public string Machine { get; set; }

        /// <summary>
        /// Custom markers are ignored, leaving the current marker type in place.
        /// </summary>
        public MarkerType MarkerType
        {
            get { return m_markerType; }
            set
            {
                if (value != MarkerType.Custom)
                {
                    m_markerType = value;
                    UpdateSeries();
                }
            }
        }

        public int MeasurementResolution
        {
            get { return m_measurementRes; }
        }

        public IUnit MeasurementUnit
        {
            get { return m_currentUnit; }
        }

        public string Name { get; set; }

        

        /// <summary>
        /// Used as the alpha of every series colour and of the axis line colour in UpdateSeries.
        /// </summary>
        public byte Opacity
        {
            get { return m_opacity; }
            set
            {
                m_opacity = value;
                UpdateSeries();
            }
        }

        /// <summary>
        /// Runs holds the series built by the last redraw; Series is the view over the same list
        /// that the graph and selection commands use.
        /// </summary>
        public ReadOnlyCollection<GraphSeries> Runs { get; private set; }


        public ICommand SelectAllCommand { get; private set; }

        public ICommand SelectAllForwardCommand { get; private set; }

        public ICommand SelectAllReverseCommand { get; private set; }

        public ICommand SelectInvertCommand { get; private set; }

        public ListCollectionView Series
        {
            get { return m_series; }
            set { m_series = value;
            PropertyChanged(this, new PropertyChangedEventArgs("Series"));
            }
        }

        public ICommand SlopeRemovalCommand { get; set; }

        public SlopeRemovalService Service
        {
            get {return m_slopeRemovalService;}
            set {m_slopeRemovalService = value;}
        }

        public string SlopeRemovalStatusAvgType
        {
            get { return m_slopeRemovalStatusAvgType; }
            set { m_slopeRemovalStatusAvgType = value; 
                PropertyChanged(this, new PropertyChangedEventArgs("SlopeRemovalStatusAvgType"));
            }
        }

        public string SlopeRemovalStatusMethodType
        {
            get { return m_slopeRemovalStatusMethodType; }
            set { m_slopeRemovalStatusMethodType = value; 
            PropertyChanged(this, new PropertyChangedEventArgs("SlopeRemovalStatusMethodType"));
            }
        }


        public int TargetResolution
        {
            get { return m_targetRes; }
        }

        public IUnit TargetUnit
        {
            get { return m_targetUnit; }
        }

        public AnalysisTestDocument TestDocument{ get{ return m_test;} set { m_test = value;} }

        public string TestName { get; set; }

        public ICommand UndoSlopeRemovalCommand { get; set; }

        public ICommand UndoZeroPointOffsetCommand { get; private set; }

        public string XDimension { get; set; }
        

        public Axis YAxis { get; set; }

        public ICommand ZeroPointOffsetCommand { get; private set; }

        public ZeroPointOffsetService ZpoService
        {
            get { return m_zpoService; }
            set { m_zpoService = value; }
        }

        public string ZPOStatus
        {
            get { return m_zpoStatus; }
            set { m_zpoStatus = value;
            PropertyChanged(this, new PropertyChangedEventArgs("ZPOStatus"));
            }
        }

        
        #endregion

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Rebuilds one series per run from the given document, either the original or the working
        /// copy, and replaces both Runs and Series.
        /// </summary>
        public void CreateRuns(AnalysisTestDocument test, string channelName)
        {
            var runs = new List<GraphSeries>();
            int i = 0;
            foreach (ITestRun run in test.TestDoc.Result.Runs)
            {
                int runCount = i++;
                if (m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    runCount = runCount / 2;
                }
                // The run label text comes from the settings culture and is passed to the run's
                // own formatting.
                string label = m_stringService.GetSettingsCultureString("LblRuns");
                string runName = (run as TestRun).ToString(label);
                var linePlot = new LineSeries { Title = runName, StrokeThickness = 1, XAxisKey = "X", YAxisKey = YAxis.Key };

                // This palette colour is only a start value; UpdateSeries below replaces it with
                // the Color brush and Opacity.
                linePlot.Color = OxyColor.FromArgb(255, BrushPalette.ColourList[m_posTierHint].R, BrushPalette.ColourList[m_posTierHint].G, BrushPalette.ColourList[m_posTierHint].B);

                // Dynamic channels can have very many targets, so they are thinned out before
                // plotting.
                if (test.TestDoc.Channels[channelName].IsDynamic)
                {
                    RenderDynamic(channelName, run, linePlot);
                }
                else
                {
                    RenderDefault(channelName, run, linePlot);
                }

                // Every series starts visible and forward, and may be changed just below.
                var series = new GraphSeries(linePlot) { Name = runName, Visible = true, Type = GraphTypes.Line,
                    Direction = GraphDirectionSense.Forward
                };

                // On a rebuild, each new series keeps the visibility of the old series whose name
                // has the same text after the first space; for the name "Run 2" that text is "2",
                // and a name without a space is compared whole.
                if (Series != null)
                {
                    string runkind =  runName.Substring(runName.IndexOf(' ') + 1);
                    var collection = Series.SourceCollection as ReadOnlyCollection<GraphSeries>;
                    series.Visible = collection.Where(s => (s.Name.Substring(s.Name.IndexOf(' ') + 1)) == runkind).FirstOrDefault().Visible;
                }

                if (run.ApproachDirection == ApproachDirectionKind.Reverse)
                {
                    series.Direction = GraphDirectionSense.Reverse;
                }

                // Lets a visibility change on one series reach the others of the same name; see
                // Series_PropertyChanged.
                series.PropertyChanged += Series_PropertyChanged;
                runs.Add(series);
            }

            Runs = new ReadOnlyCollection<GraphSeries>(runs);
            // Styling is applied before the new view is set, so the Series change notification
            // already shows the final colours.
            UpdateSeries();
            Series = new ListCollectionView(Runs);

        }

        public string GetInvertGraphStatus()
        {
           return m_stringService.GetString("UI_GraphInvert");
        }

        /// <summary>
        /// Builds the offset status line from the working copy: the stored position converted to
        /// the target unit, formatted in the current culture and followed by the unit symbol. The
        /// cast fails if the position key is missing, so callers check for it first.
        /// </summary>
        public string GetZPOStatus()
        {
            var zpoMeasurement = (Measurement)m_testCopyforOperation.TestDoc.Result.TestParameters[KeyZPOffsetPosition];
            var zpoMeasurement1 = zpoMeasurement.ToUnit(TargetUnit).Quantity;
            return m_stringService.GetString(KeyZPOffsetPosition) + " : " + zpoMeasurement1.ToString(CultureInfo.CurrentCulture) + " " + TargetUnit.Symbol;
        }

        //get real test document
        public string GetZPOStatusforRealTestDoc()
        {
            // Same text as GetZPOStatus but read from the original document.
            var zpoMeasurement = (Measurement)m_test.TestDoc.Result.TestParameters[KeyZPOffsetPosition];
            var zpoMeasurement1 = zpoMeasurement.ToUnit(TargetUnit).Quantity;
            return m_stringService.GetString(KeyZPOffsetPosition) + " : " + zpoMeasurement1.ToString(CultureInfo.CurrentCulture) + " " + TargetUnit.Symbol;
        }

        
       

        /// <summary>
        /// Opens the slope removal dialog for this channel on the working copy and applies or
        /// undoes the outcome.
        /// </summary>
        public void SlopeRemovalHandler()
        {
            ICompareViewOperation slopeRemovalservice = null;
            // The service is created once and reused, so choices made in the dialog are kept
            // between openings.
            if (m_slopeRemovalService == null)
            {
                m_slopeRemovalService = new SlopeRemovalService(m_stringService,m_modalService,
                    m_slopeRemovalView);
                // A channel that is already detrended shows the method and averaging from the
                // global settings as its current choice.
                if (m_testCopyforOperation.TestDoc.Channels[Name].Detrended)
                {
                    m_slopeRemovalService.SelectedMethodType = SettingsManager.Instance.StraightnessDetrendMethod;
                    m_slopeRemovalService.SelectedAveragingType = SettingsManager.Instance.StraightnessAvgType;
                }

            }
                slopeRemovalservice = m_slopeRemovalService.InvokeDialog(m_testCopyforOperation.TestDoc, Name);

                ApplySlopeRemoval(slopeRemovalservice);

        }

       

        /// <summary>
        /// Copies the current colour, opacity, line style and marker type onto the y axis and every
        /// run. Before the first CreateRuns, or with a brush that is not solid, it does nothing.
        /// </summary>
        public void UpdateSeries()
        {
            var color = Color as SolidColorBrush;
            if (Runs!=null&&color != null)
            {
    
                // For example, Opacity 128 with a red brush gives ARGB (128, 255, 0, 0) for lines,
                // markers and axis.
                OxyColor Colour = OxyColor.FromArgb(Opacity, color.Color.R, color.Color.G, color.Color.B);
                YAxis.AxislineColor = Colour;
                YAxis.TicklineColor = Colour;
              
                foreach (GraphSeries series in Runs)
                {
                    series.Series.LineStyle = m_lineStyle;
                    series.Series.MarkerType = m_markerType;
                    series.Series.MarkerSize = 2;
                    series.Series.MarkerFill = Colour;
                    series.Series.MarkerStroke = Colour;
                    series.Series.Color = Colour;
                }

                PropertyChanged(this, new PropertyChangedEventArgs("Series"));
            }
        }

        /// <summary>
        /// Redraws in the current settings from the working copy when slope removal or offset is
        /// applied, otherwise from the original.
        /// </summary>
        public void UpdateUnits()
        {
            if ((IsSlopeRemovalApplied||IsZPOApplied))
            {
                UpdateWithUnitsOnWorkingCopy();
            }
            else
            {
                UpdateWithUnits();
            }
        }

        /// <summary>
        /// Reloads units and resolutions from the settings for the original document and rebuilds
        /// the runs from it, so operations on the working copy are not drawn.
        /// </summary>
        public void UpdateWithUnits()
        {

            //get display units
            m_currentUnit = SettingsManager.Instance.GetMeasurementUnit(m_test.TestDoc.Channels[Name], out m_measurementRes);
            m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test.TestDoc, out m_targetRes);
            YAxis.Unit = m_currentUnit.Symbol;

            CreateRuns(m_test, Name);

        }

        /// <summary>
        /// Runs the offset service on the working copy, with or without its dialog depending on
        /// m_isApplyZPOwithOutDialogBox, then updates the flags, status and graph when the service
        /// returns true.
        /// </summary>
        private void ApplyZeroPointOffset()
        {


            if (m_zpoService.InvokeZeroPointOffsetDialog(m_testCopyforOperation.TestDoc, Name,m_eventAggregator,m_modalService,m_zpoView,m_isApplyZPOwithOutDialogBox,m_isApply))
            {
                // The position parameter being present is what counts as an applied offset.
                if (m_testCopyforOperation.TestDoc.Result.TestParameters.ContainsKey(KeyZPOffsetPosition))
                {
                    IsZPOApplied = true;
                    ZPOStatus = GetZPOStatus();
                    if(m_testCopy!=null)
                    {
                        // Keeps the offset parameters in m_testCopy so they can be put back into a
                        // later clone of the original, which would not have them.
                        m_testCopy.TestDoc.Result.TestParameters = m_testCopyforOperation.TestDoc.Result.TestParameters;
                    }
                    else
                    {
                        m_testCopy = m_testCopyforOperation;
                    }
                }
                else
                {
                    IsZPOApplied = false;
                }
                // Any applied operation means the working copy holds the data to draw.
                if (( IsSlopeRemovalApplied || IsInvertApplied || IsZPOApplied))
                {
                    UpdateWithUnitsOnWorkingCopy();
                }
                else
                {
                    UpdateWithUnits();
                }


            }
            // Reset on every path, so each caller has to set the flag again before its own call.
            m_isApplyZPOwithOutDialogBox = false;
        }

        /// <summary>
        /// Rebuilds all runs in the unit just picked in the combo box, using series that carry the
        /// target and measurement unit symbols and resolutions. Unlike CreateRuns it plots every
        /// reading, thins nothing, and starts every series visible.
        /// </summary>
        private void DimensionUnits_CurrentChanged(object sender, EventArgs e)
        {


            m_currentUnit = DimensionUnits.CurrentItem as IUnit;

            if (m_currentUnit != null)
            {
                // Targets keep the target unit and resolution; only the y unit changes.
                var specification = new GraphUnitSpecs(m_targetUnit.Symbol, m_targetRes,
                m_currentUnit.Symbol, m_measurementRes);

                YAxis.Unit = m_currentUnit.ShortName;

                var runs = new List<GraphSeries>();
                int i = 0;
                // As in UpdateUnits: applied slope removal or offset is drawn from the working copy.
                var test = (IsSlopeRemovalApplied || IsZPOApplied) ? m_testCopyforOperation : m_test;
                foreach (ITestRun run in test.TestDoc.Result.Runs)
                {
                    int runCount = i++;
                    if (m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                    {
                        runCount = runCount / 2;
                    }
                    // Names are built as in CreateRuns, whose visibility carry-over finds each old
                    // series by the text after the first space.
                    string runName = (run as TestRun).ToString(m_stringService.GetSettingsCultureString("LblRuns"));
                    var linePlot = new LonsbroughLineSeries(runName, specification) { StrokeThickness = 1, XAxisKey = "X", YAxisKey = YAxis.Key };

                 
                    linePlot.Color = OxyColor.FromArgb(255, ((SolidColorBrush)Color).Color.R, ((SolidColorBrush)Color).Color.G, ((SolidColorBrush)Color).Color.B);
                    


                    var readings = run.ChannelMeasurements[Name];
                    for (int j = 0; j < readings.Count; j++)
                    {
                        // Targets are converted to the target unit, as in CreateRuns.
                        linePlot.Points.Add(new DataPoint(run.NominalTargets[j].ToUnit(m_targetUnit).Quantity, readings[j].Value.ValueOf.ToUnit(m_currentUnit).Quantity * (!IsInvertApplied ? 1 : -1)));
                    }

                    var series = new GraphSeries(linePlot) { Name = runName, Visible = true, Type = GraphTypes.Line };

                    if (run.ApproachDirection == ApproachDirectionKind.Reverse)
                    {
                        series.Direction = GraphDirectionSense.Reverse;
                    }

                    series.PropertyChanged += Series_PropertyChanged;
                    runs.Add(series);
                }
                Runs = new ReadOnlyCollection<GraphSeries>(runs);
                Series = new ListCollectionView(Runs);

                // Resets the axis view so its range fits the values in the new unit.
                YAxis.Reset();

            }
        }

        /// <summary>
        /// Toggles the sign of all plotted readings; the render methods multiply each reading by -1
        /// while IsInvertApplied is true.
        /// </summary>
        private void InvertGraphHandler()
        {
            IsInvertApplied = !IsInvertApplied ? true : false;
            UpdateUnits();
            // The status text is only set when the inversion is switched on.
            if (IsInvertApplied)
            {
                InvertStatus = GetInvertGraphStatus();
            }
        }

        /// <summary>
        /// Deletes every offset key from the working copy; keys that are absent are skipped.
        /// </summary>
        private void RemoveOffsetInfo()
        {
            if (m_testCopyforOperation.TestDoc.Result.TestParameters.ContainsKey(KeyZPOffsetType))
            {
                m_testCopyforOperation.TestDoc.Result.TestParameters.Remove(KeyZPOffsetType);
            }
            if (m_testCopyforOperation.TestDoc.Result.TestParameters.ContainsKey(KeyZPOffsetPosition))
            {
                m_testCopyforOperation.TestDoc.Result.TestParameters.Remove(KeyZPOffsetPosition);
            }
            if (m_testCopyforOperation.TestDoc.Result.TestParameters.ContainsKey(KeyZPOffsetAmount))
            {
                m_testCopyforOperation.TestDoc.Result.TestParameters.Remove(KeyZPOffsetAmount);
            }
            if (m_testCopyforOperation.TestDoc.Result.TestParameters.ContainsKey(KeyZPOffsetRun))
            {
                m_testCopyforOperation.TestDoc.Result.TestParameters.Remove(KeyZPOffsetRun);
            }
        }

        /// <summary>
        /// Plots one point per reading, pairing reading j with nominal target j, so the run needs
        /// at least as many targets as readings.
        /// </summary>
        private void RenderDefault(string channelName, ITestRun run, LineSeries linePlot)
        {
            var readings = run.ChannelMeasurements[channelName];
            for (int j = 0; j < readings.Count; j++)
            {
                linePlot.Points.Add(new DataPoint(run.NominalTargets[j].ToUnit(m_targetUnit).Quantity,
                    readings[j].Value.ValueOf.ToUnit(m_currentUnit).Quantity * (!IsInvertApplied ? 1:-1)));
            }
        }

        /// <summary>
        /// Splits the targets into windows of interval points and plots each window's extremes
        /// instead of every reading. With 10000 targets and a limit of 500, interval is 20, so j
        /// visits 0, 20, 40 and so on.
        /// </summary>
        private void RenderDynamic(string channelName, ITestRun run, LineSeries linePlot)
        {
            int targetCount = m_test.TestDoc.Method.TargetInfo.NumberOfTargets;
            //Keeps the number of points in the graph small regardless of the number of targets in the test
            int interval = targetCount / SettingsManager.Instance.MaximumNumberOfPointsInGraph;
            //ensure that interval is never equal to zero.
            if (interval == 0)
            {
                // With fewer targets than the limit, integer division gives 0; an interval of 1
                // then plots every reading one by one.
                interval = 1;
            }

            for (int j = 0; j < targetCount; j += interval)
            {

                double target = run.NominalTargets[j].ToUnit(m_targetUnit).Quantity;
                double reading = run.ChannelMeasurements[channelName][j].Value.ValueOf.ToUnit(m_currentUnit).Quantity;

                if (interval > 1)
                {
                  AddPointsInSequence(channelName, run, linePlot, targetCount, interval, j, reading);
                }
                else
                {
                    linePlot.Points.Add(new DataPoint(target, reading * (!IsInvertApplied ? 1 : -1)));
                }
            }
        }

        /// <summary>
        /// Scans the window from j up to j + interval, cut off at targCount, and adds its lowest
        /// and highest reading as points in target order, so peaks survive the thinning.
        /// </summary>
        private void AddPointsInSequence(string channelName, ITestRun run, LineSeries linePlot, int targCount,
            int interval, int j, double reading)
        {
            // The start reading seeds both extremes; strict comparisons keep the first index of
            // equal values.
            double maxReading = reading, minReading = reading;
            int maxIndex = j, minIndex = j;
            //look for max value and save it's index or find min value and save an index for it.
            for (int i = j; i < (j + interval) && i < targCount; i++ )
            {
                double reading2 = run.ChannelMeasurements[channelName][i].Value.ValueOf.ToUnit(m_currentUnit).Quantity;
                if (reading2 > maxReading)
                {
                    maxReading = reading2;
                    maxIndex = i;
                }
                if (reading2 < minReading)
                {
                    minReading = reading2;
                    minIndex = i;
                }
            }
            // For readings 3, 1, 5 from index j, the minimum 1 at j+1 comes before the maximum 5
            // at j+2, so the point at j+1 is added first, then the point at j+2.
            if (minIndex < maxIndex)
            {
                double minTarget = run.NominalTargets[minIndex].ToUnit(m_targetUnit).Quantity;
                linePlot.Points.Add(new DataPoint(minTarget, minReading * (!IsInvertApplied ? 1 : -1)));
            }
            double target = run.NominalTargets[maxIndex].ToUnit(m_targetUnit).Quantity;
            linePlot.Points.Add(new DataPoint(target, maxReading * (!IsInvertApplied ? 1 : -1)));
            // Otherwise the minimum is added after the maximum. In a flat window both indexes stay
            // j, so the same point is added twice.
            if (minIndex >= maxIndex)
            {
                double maxTarget = run.NominalTargets[minIndex].ToUnit(m_targetUnit).Quantity;
                linePlot.Points.Add(new DataPoint(maxTarget, minReading * (!IsInvertApplied ? 1 : -1)));
            }
        }

        /// <summary>
        /// Shows only the forward runs and hides the reverse ones.
        /// </summary>
        private void SelectAllForwardHandler()
        {
            //runs up or  down
            foreach
                (var serie in (Series.SourceCollection as ReadOnlyCollection<GraphSeries>))
            {
                if (serie != null)
                {
                    if (serie.Direction ==
                        GraphDirectionSense.Forward)
                    {
                        serie.Visible = true;
                    }
                    else
                    {
                        serie.Visible = false;
                    }
                }
            }
        }

        /// <summary>
        /// Makes every run of this channel visible.
        /// </summary>
        private void SelectAllHandler()
        {
            foreach
                (var serie in (Series.SourceCollection as ReadOnlyCollection<GraphSeries>))
            {
                if (serie != null)
                    serie.Visible = true;
            }
        }

        /// <summary>
        /// Shows only the reverse runs and hides the forward ones.
        /// </summary>
        private void SelectAllReverseHandler()
        {
            foreach
                (var serie in (Series.SourceCollection as ReadOnlyCollection<GraphSeries>))
            {
                if (serie != null)
                {
                    if (serie.Direction ==
                        GraphDirectionSense.Reverse)
                    {
                        serie.Visible =  true;
                    }
                    else
                    {
                        serie.Visible =  false;
                    }
                }

            }
        }

        /// <summary>
        /// Swaps the visibility of each run.
        /// </summary>
        private void SelectInvertHandler()
        {
            foreach
                (var serie in (Series.SourceCollection as ReadOnlyCollection<GraphSeries>))
            {
                if (serie != null)
                    serie.Visible = !serie.Visible;
            }

        }

        /// <summary>
        /// Applies the channel selection state to every run.
        /// </summary>
        private void SelectSeries()
        {
            foreach
            (var serie in (Series.SourceCollection as ReadOnlyCollection<GraphSeries>))
            {
                if (serie != null)
                    serie.Visible = m_isSelected;
            }
        }

        /// <summary>
        /// Copies the plot visibility of the series that changed onto every series whose name
        /// equals that plot's title, which includes itself since CreateRuns uses the same text for
        /// both. It then raises a Series change so the graph redraws.
        /// </summary>
        private void Series_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var series = sender as GraphSeries;
            if (series != null)
            {
                foreach
                    (var serie in (Series.SourceCollection as ReadOnlyCollection<GraphSeries>))
                {
                    if (serie != null)
                        if (serie.Name == series.Series.Title)
                        {
                            serie.Visible = series.Series.IsVisible;
                        }
                }
            }
            PropertyChanged(this, new PropertyChangedEventArgs("Series"));
        }

        /// <summary>
        /// Marks slope removal as applied and builds both status lines from the chosen method and
        /// averaging type, looked up as strings under "_" plus the type name. It then redraws from
        /// the working copy even when no service exists.
        /// </summary>
        private void UpdateSlopeRemovalStatus()
        {
            if (m_slopeRemovalService != null)
            {
                IsSlopeRemovalApplied = true;
                SlopeRemovalStatusMethodType = m_stringService.GetString("UI_Analysis_Method") +
                                               " : " + m_stringService.GetString("_" + m_slopeRemovalService.SelectedMethodType);

                SlopeRemovalStatusAvgType = m_stringService.GetString("UI_Analysis_AveragingType") + " : " + m_stringService.GetString("_" + m_slopeRemovalService.SelectedAveragingType);

            }
            UpdateWithUnitsOnWorkingCopy();
        }

        /// <summary>
        /// Drops slope removal by re-cloning the working copy from the original, then restores and
        /// reapplies any offset without its dialog.
        /// </summary>
        private void UndoSlopeRemovalHandler()
        {
            IsSlopeRemovalApplied = false;
            // Draws the original at once; when an offset is reapplied below, ApplyZeroPointOffset
            // redraws again.
            UpdateWithUnits();
            if (IsZPOApplied)
            {
                m_testCopyforOperation = m_test.Clone() as AnalysisTestDocument;

                // A fresh clone has no offset position unless the original had one, so the saved
                // parameters from m_testCopy are put back.
                if (!m_testCopyforOperation.TestDoc.Result.TestParameters.ContainsKey(KeyZPOffsetPosition))
                {
                    m_testCopyforOperation.TestDoc.Result.TestParameters = m_testCopy.TestDoc.Result.TestParameters;
                }


                m_isApplyZPOwithOutDialogBox = true;
                ApplyZeroPointOffset();
            }
            else
            {
                m_testCopyforOperation = m_test.Clone() as AnalysisTestDocument;
            }

            // Cleared last, since the working copy has just been replaced.
            m_testCopyforOperation.TestDoc.Channels[Name].Detrended = false;
        }

        /// <summary>
        /// Removes the offset. When slope removal or inversion is also active, the offset path is
        /// run again on the working copy with the apply flag false and no dialog, so the other
        /// operations stay; otherwise the offset keys are deleted and the original is drawn.
        /// </summary>
        private void UndoZeroPointOffsetHandler()
        {
            
            if (IsSlopeRemovalApplied || IsInvertApplied)
            {
                m_isApply = false;
                 m_isApplyZPOwithOutDialogBox = true;
                ApplyZeroPointOffset();
                // Back to true, the value every other path expects.
                m_isApply = true;
            }
            else
            {
                RemoveOffsetInfo();
                UpdateWithUnits();
            }
            // Set after the calls above, so it overrides ApplyZeroPointOffset setting the flag to
            // true when the position key is still there.
            IsZPOApplied = false;


        }

        /// <summary>
        /// Reloads units from the settings for the working copy and rebuilds the runs from it.
        /// </summary>
        private void UpdateWithUnitsOnWorkingCopy()
        {

            //get display units
            m_currentUnit = SettingsManager.Instance.GetMeasurementUnit(m_testCopyforOperation.TestDoc.Channels[Name], out m_measurementRes);
            m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_testCopyforOperation.TestDoc, out m_targetRes);
 
            YAxis.Unit = m_currentUnit.Symbol;

            CreateRuns(m_testCopyforOperation, Name);
        }

        /// <summary>
        /// Applies the offset through the dialog, unless m_isApplyZPOwithOutDialogBox is set. The
        /// service is created on first use.
        /// </summary>
        private void ZeroPointOffsetHandler()
        {
            if (m_zpoService == null)
            {
                m_zpoService = new ZeroPointOffsetService(m_stringService);
            }
            // With no other operation active, the offset starts from a fresh clone of the original
            // unless the working copy already carries an offset, and the channel counts as not
            // detrended.
            if (!IsSlopeRemovalApplied && !IsInvertApplied)
            {
                if (!m_testCopyforOperation.TestDoc.Result.TestParameters.ContainsKey(KeyZPOffsetPosition))
                {
                    m_testCopyforOperation = m_test.Clone() as AnalysisTestDocument;
                }
                m_testCopyforOperation.TestDoc.Channels[Name].Detrended = false;
            }
           ApplyZeroPointOffset();
        }

        
        /// <summary>
        /// Sets the starting state from what the caller passes in: the copy that carries an offset,
        /// whether that offset is active, and the slope removal from the global settings. The order
        /// matters: clone, restore offset parameters, slope removal, offset, then draw and select.
        /// </summary>
        private void GetSettingsFromTestExplorer(string channelName, bool  isZpoAppliedAlready,
                                                 AnalysisTestDocument testCopy, ChannelInfo channelInfo)
        {
            if (testCopy != null)
            {
                // A clone is kept so later changes to the working copy do not reach the caller's
                // document.
                m_testCopy = testCopy.Clone() as AnalysisTestDocument;
            }
            m_testCopyforOperation = m_test.Clone() as AnalysisTestDocument;
            
            // The offset parameters come from the caller's copy, so testCopy has to be given
            // whenever isZpoAppliedAlready is true.
            if(isZpoAppliedAlready)
            {   m_testCopyforOperation.TestDoc.Result.TestParameters = m_testCopy.TestDoc.Result.TestParameters;
            }
           
            ApplySlopeRemovalFromSettingsManager(channelName, channelInfo);

            if (isZpoAppliedAlready)
            {
                m_isApplyZPOwithOutDialogBox = true;
                IsZPOApplied = true;
                // Runs with the dialog suppressed; the flag is cleared again afterwards.
                ZeroPointOffsetHandler();
                m_isApplyZPOwithOutDialogBox = false;
            }

            CreateRuns(m_testCopyforOperation, channelName);

            // Needs Series from CreateRuns just above, since the setter changes the visibility of
            // every run.
            IsSelected = true;
        }

        

        /// <summary>
        /// Detrends the working copy with the global method, averaging type and slope unit when the
        /// channel is a straightness channel, slope removal is enabled in the settings, and the
        /// test has no "Incomplete" tag.
        /// </summary>
        private void ApplySlopeRemovalFromSettingsManager(string channelName, ChannelInfo channelInfo)
        {
            if (ChannelLibrary.IsStraightnessChannel(channelName) &&
                    SettingsManager.Instance.SlopeRemovalEnabled)
            {

                // FirstOrDefault yields "Incomplete" when the tag is present and null otherwise,
                // so the block runs only for tests without it.
                if (string.IsNullOrEmpty((from c in m_testCopyforOperation.TestDoc.SystemTags where c.Equals("Incomplete") select c).FirstOrDefault()))
                    {
                            m_testCopyforOperation.Detrend(channelInfo.Name, SettingsManager.Instance.StraightnessDetrendMethod, SettingsManager.Instance.StraightnessAvgType, SettingsManager.Instance.GetCurrentSlopeUnit());
                            // channelInfo comes from the original document, so its channel is
                            // marked as detrended as well as the working copy's.
                            channelInfo.Detrended = true;
                            UpdateUnits();
                            IsSlopeRemovalApplied = true;
                            SlopeRemovalStatusMethodType = m_stringService.GetString("UI_Analysis_Method") +
                                                           " : " + m_stringService.GetString("_" +
                                                                                             SettingsManager.Instance.
                                                                                                 StraightnessDetrendMethod);
                            SlopeRemovalStatusAvgType = m_stringService.GetString("UI_Analysis_AveragingType") + " : " +
                                                        m_stringService.GetString("_" +
                                                                                  SettingsManager.Instance.StraightnessAvgType);
                            m_testCopyforOperation.TestDoc.Channels[Name].Detrended = true;
                        }
            }
        }

        /// <summary>
        /// Does nothing unless the dialog reports that slope removal was applied; its enabled state
        /// then decides between applying and undoing.
        /// </summary>
        private void ApplySlopeRemoval(ICompareViewOperation slopeRemovalservice)
        {

            if (m_slopeRemovalService.SlopeRemovalViewModel.IsAppliedSlopeRemoval)
            {

                if (m_slopeRemovalService.SlopeRemovalViewModel.SlopeRemovalEnabled)
                {
                    EnableSlopeRemoval(slopeRemovalservice);
                }
                else
                {
                    UndoSlopeRemoval();
                }
            }
        }

        /// <summary>
        /// Rebuilds the working copy from the original without slope removal; if an offset is
        /// active, its saved parameters are restored from m_testCopy and it is reapplied without a
        /// dialog, which also redraws.
        /// </summary>
        private void UndoSlopeRemoval()
        {
            if (IsZPOApplied)
            {
                m_testCopyforOperation = m_test.Clone() as AnalysisTestDocument;
                m_testCopyforOperation.TestDoc.Result.TestParameters = m_testCopy.TestDoc.Result.TestParameters;
                m_isApplyZPOwithOutDialogBox = true;
                ApplyZeroPointOffset();
            }
            else
            {
                m_testCopyforOperation = m_test.Clone() as AnalysisTestDocument;
                UpdateWithUnits();
            }
            // Flags are cleared after the rebuild, and Detrended only on the new working copy.
            IsSlopeRemovalApplied = false;
            m_testCopyforOperation.TestDoc.Channels[Name].Detrended = false;
        }

        /// <summary>
        /// Applies the dialog's slope removal to the working copy, then applies the offset again on
        /// top of the detrended data when one is active.
        /// </summary>
        private void EnableSlopeRemoval(ICompareViewOperation slopeRemovalservice)
        {
            //get settings from slope removal utility.
            slopeRemovalservice.Apply(m_testCopyforOperation, Name);
            UpdateSlopeRemovalStatus();
            if (IsZPOApplied)
            {
                m_isApplyZPOwithOutDialogBox = true;
                ApplyZeroPointOffset();
            }
            m_testCopyforOperation.TestDoc.Channels[Name].Detrended = true;
        }

        /// <summary>
        /// Creates the left y axis for this channel and its default colour. PositionTier is
        /// posTierHint / 2, so hints 0 and 1 share tier 0 and hints 2 and 3 share tier 1. The
        /// padding keeps 20% space above and below the data.
        /// </summary>
        private void SetYAxisStyle(AnalysisTestDocument test, int posTierHint)
        {
            //Start off the y axis
            YAxis = new OxyPlot.Axes.LinearAxis { Position = AxisPosition.Left };
            YAxis.PositionTier = posTierHint / 2;
            YAxis.MinimumPadding = 0.2;
            YAxis.MaximumPadding = 0.2;
            YAxis.ClipTitle = false;

            var Colour = OxyColor.FromArgb(255, BrushPalette.ColourList[posTierHint].R, BrushPalette.ColourList[posTierHint].G, BrushPalette.ColourList[posTierHint].B);
           
            // Setting Color calls UpdateSeries, which does nothing here because no runs exist yet.
            Color = BrushPalette.BrushList[posTierHint];
              
            // The x dimension is the name of the dimension that the method's target unit belongs
            // to.
            XDimension = test.TestDoc.Method.TargetInfo.TargetUnit.ParentDimension.Name;

            YAxis.AxislineColor = Colour;
            YAxis.TicklineColor = Colour;
            YAxis.AxislineStyle = LineStyle.Solid;
            YAxis.AxislineThickness = 1;
        }



        /// <summary>
        /// Returns true only when the original test has no "Incomplete" system tag; the offset and
        /// slope removal commands use it to decide whether they can run.
        /// </summary>
        private  bool CanBeApplied()
        {
            if (string.IsNullOrEmpty((from c in m_test.TestDoc.SystemTags where c.Equals("Incomplete") select c).FirstOrDefault()))
            {
                return true;
            }
            return false;
        }
    }
}
