using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using IView = Meltazo.Calibration.Valrevia.Infrastructure.Interfaces.IView;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
//using Meltazo.Calibration.Valrevia.Model.ResultTypes;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using OxyPlot;
using OxyPlot.Annotations;
using OxyPlot.Axes;
using OxyPlot.Series;
using OxyPlot.Wpf;
using Axis = OxyPlot.Axes.Axis;
using LinearAxis = OxyPlot.Axes.LinearAxis;
using LineAnnotation = OxyPlot.Annotations.LineAnnotation;

namespace CompareModule.ViewModels
{
    public partial class CompareViewModel : INotifyPropertyChanged, IViewModel, IDisposable
    {
        /// <summary>
        /// The m_add more channels
        /// </summary>
        private DelegateCommand m_addMoreChannels;

        private readonly IEventAggregator m_eventAggregator;
        
        private readonly IStringService m_stringService;

        /// <summary>
        /// The m_channel list
        /// </summary>
        private List<CompareViewChannel> m_channelList;

        /// <summary>
        /// The m_channels
        /// </summary>
        private ListCollectionView m_channels;

        /// <summary>
        /// The m_close compare view
        /// </summary>
        private DelegateCommand m_closeCompareViewCommand;

        /// <summary>
        /// The m_compare view series information
        /// </summary>
        private ListCollectionView m_compareViewSeriesInfo;

        /// <summary>
        /// The m_current channel
        /// </summary>
        private CompareViewChannel m_currentChannel;

        /// <summary>
        /// The m_delete command
        /// </summary>
        private DelegateCommand m_deleteChannelCommand;
        /// <summary>
        /// The m_dialog service
        /// </summary>
        private IModalDialogService m_dialogService;

        /// <summary>
        /// The m_graph data
        /// </summary>
        private PlotModel m_plot;

        /// <summary>
        /// The m_ reset command
        /// </summary>
        private DelegateCommand m_resetCommand;

        /// <summary>
        /// The m_x
        /// </summary>
        private double m_minX;

        /// <summary>
        /// The m_ maximum x
        /// </summary>
        private double m_maxX;

        /// <summary>
        /// The m_test repo
        /// </summary>
        private readonly ITestRepository m_testRepo;

        /// <summary>
        /// The m_unit service
        /// </summary>
        private readonly IUnitService m_unitService;

        /// <summary>
        /// The path of line style images.
        /// </summary>
        private string m_lineStyleImagesPath = "/Meltazo.Calibration.Valrevia.Presentation.UI;component/Images/LineStyles/{0}.png";

        /// <summary>
        /// The path of marker images.
        /// </summary>
        private string m_markerStyleImagesPath = "/Meltazo.Calibration.Valrevia.Presentation.UI;component/Images/MarkerStyles/{0}.png";

        /// <summary>
        /// The m_target unit
        /// </summary>
        private string m_targetUnit;

        /// <summary>
        /// The m_sub token
        /// </summary>
        private SubscriptionToken m_subToken;

        /// <summary>
        /// true if print and viewpdf enabled else false
        /// </summary>
        private bool m_isViewPdfEnabled = true;

        /// <summary>
        /// ZPO view instance
        /// </summary>
        private IView m_zpoView;

        /// <summary>
        /// Slope removal view instance
        /// </summary>
        private IView m_slopeRemovalView;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="CompareViewModel" /> class.
        /// </summary>
        /// <param name="testRepo">The test repo.</param>
        /// <param name="unitService">The unit service.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        /// <param name="mdlService">The MDL service.</param>
        /// <param name="zpoView">ZPO view instance</param>
        /// <param name="slopeRemovalView">Slope removal view instance</param>
        public CompareViewModel(
            ITestRepository testRepo,
            IUnitService unitService,
            IEventAggregator eventAggregator,
            IModalDialogService mdlService,
            IView zpoView,
            IView slopeRemovalView,
            IStringService stringService)
        {
            m_dialogService = mdlService;
            m_stringService = stringService;

            m_channelList = new List<CompareViewChannel>();
            m_addMoreChannels = new DelegateCommand(AddMoreChannelsHandler);
            m_resetCommand = new DelegateCommand(ResetHandler, CanReset);
            m_closeCompareViewCommand = new DelegateCommand(CloseCompareViewHandler);
            m_deleteChannelCommand = new DelegateCommand(DeleteChannelHandle, CanDelete);
            PrintCommand = new DelegateCommand(PrintHandler);
            ViewPdfCommand = new DelegateCommand(PrintPreviewHandler);
            m_testRepo = testRepo;
            GraphData = new PlotModel();

            // Style pickers must exist before CurrentChannel is set, because its setter moves
            // their current items.
            PopulateStyleOptions();

            m_unitService = unitService;
            m_eventAggregator = eventAggregator;
            // The token is kept so Dispose can unsubscribe from settings changes.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(SettingsChanged);
            m_zpoView = zpoView;
            m_slopeRemovalView = slopeRemovalView;
        }

        #endregion

        #region Events

        /// <summary>
        /// The close compare view event
        /// </summary>
        public event EventHandler CloseCompareViewEvent;

        /// <summary>
        /// The property changed event
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = delegate { };

        #endregion

        #region Properties

        /// <summary>
        /// Gets the AddMoreChannel Command.
        /// </summary>
        /// <value>The add more channels.</value>
        public ICommand AddMoreChannels
        {
            get
            {
                return m_addMoreChannels;
            }
        }

        /// <summary>
        /// Gets or sets all brushes.
        /// </summary>
        /// <value>The all brushes.</value>
        public ListCollectionView AllBrushes { get; set; }

        /// <summary>
        /// Gets or sets all line styles.
        /// </summary>
        /// <value>All line styles.</value>
        public ListCollectionView AllLineStyles { get; set; }

        /// <summary>
        /// Gets or sets all marker types.
        /// </summary>
        /// <value>All marker types.</value>
        public ListCollectionView AllMarkerTypes { get; set; }

        /// <summary>
        /// Gets or sets the channels.
        /// </summary>
        /// <value>The channels.</value>
        public ICollectionView Channels
        {
            get
            {
                return m_channels;
            }

            set
            {
                m_channels = value as ListCollectionView;
                PropertyChanged(this, new PropertyChangedEventArgs("Channels"));
            }
        }

        /// <summary>
        /// Gets the Close comparison view command
        /// </summary>
        /// <value>The close compare view command.</value>
        public ICommand CloseCompareViewCommand
        {
            get
            {
                return m_closeCompareViewCommand;
            }
        }

        /// <summary>
        /// Gets or sets the compare view series information.
        /// </summary>
        /// <value>The compare view series information.</value>
        public ICollectionView CompareViewSeriesInformation
        {
            get
            {
                return m_compareViewSeriesInfo;
            }

            set
            {
                m_compareViewSeriesInfo = value as ListCollectionView;
                PropertyChanged(this, new PropertyChangedEventArgs("CompareViewSeriesInformation"));
            }
        }

        /// <summary>
        /// Gets or sets the current channel.
        /// </summary>
        /// <value>The current channel.</value>
        public CompareViewChannel CurrentChannel
        {
            get
            {
                return m_currentChannel;
            }

            set
            {              
                m_currentChannel = value;
                if (m_currentChannel != null)
                {
                    SetCurrentChannelStyles(m_currentChannel);
                }
                else
                {
                    // With no channel, the style pickers are cleared so no style stays
                    // highlighted.
                    AllLineStyles.MoveCurrentToPosition(-1);
                    AllMarkerTypes.MoveCurrentToPosition(-1);
                    AllBrushes.MoveCurrentToPosition(-1);
                }

                // ShowControlPanel depends on CurrentChannel, so it is announced together with it.
                PropertyChanged(this, new PropertyChangedEventArgs("ShowControlPanel"));
                PropertyChanged(this, new PropertyChangedEventArgs("CurrentChannel"));
            }
        }

        /// <summary>
        /// Gets or sets the delete channel command.
        /// </summary>
        /// <value>The delete channel command.</value>
        public ICommand DeleteChannelCommand
        {
            get
            {
                return m_deleteChannelCommand;
            }
        }

        /// <summary>
        /// Gets or sets the data.
        /// </summary>
        /// <value>The Graph Data</value>
        public PlotModel GraphData
        {
            get
            {
                return m_plot;
            }

            set
            {
                m_plot = value;
                PropertyChanged(this, new PropertyChangedEventArgs("GraphData"));
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is view PDF enabled.
        /// </summary>
        /// <value><c>true</c> if this instance is view PDF enabled; otherwise, <c>false</c>.</value>
        public bool IsViewPdfEnabled
        {
            get
            {
                return m_isViewPdfEnabled;
            }

            private set
            {
                m_isViewPdfEnabled = value;
                PropertyChanged(this, new PropertyChangedEventArgs("IsViewPdfEnabled"));
            }
        }

        /// <summary>
        /// Gets the Print Command.
        /// </summary>
        /// <value>The print command.</value>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets the Reset Command.
        /// </summary>
        /// <value>The reset command.</value>
        public ICommand ResetCommand
        {
            get
            {
                return m_resetCommand;
            }
        }

        /// <summary>
        /// Gets a value indicating whether [show control panel].
        /// </summary>
        /// <value><c>true</c> if [show control panel]; otherwise, <c>false</c>.</value>
        public bool ShowControlPanel
        {
            get
            {
                // The panel shows only for a selected current channel in a non-empty list.
                if (CurrentChannel == null || m_channelList.Count == 0)
                {
                    return false;
                }

                return CurrentChannel.IsSelected;
            }
        }

        /// <summary>
        /// Gets the name of the view.
        /// </summary>
        /// <value>The name of the view.</value>
        public string ViewName
        {
            get
            {
                return "Compare view";
            }
        }

        /// <summary>
        /// Gets the View Pdf Command.
        /// </summary>
        /// <value>The view PDF command.</value>
        public ICommand ViewPdfCommand { get; private set; }

        /// <summary>
        /// Gets the view rank.
        /// </summary>
        /// <value>The view rank.</value>
        public int ViewRank
        {
            get
            {
                return 6;
            }
        }

        /// <summary>
        /// Gets or sets the X dimension.
        /// </summary>
        /// <value>The X dimension.</value>
        public string XDimension { get; set; }

        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// Adds the channel.
        /// </summary>
        /// <param name="channelName">Name of the channel.</param>
        /// <param name="test">The experimental test.</param>
        /// <param name="isSelected">if set to <c>true</c> [is selected].</param>
        /// <param name="cloneTest">The clone test.</param>
        /// <param name="isZPOApplied">if set to <c>true</c> [is zpo applied].</param>
        public void AddChannel(string channelName, ITest test, bool isSelected, ITest cloneTest, bool isZPOApplied)
        {
            // The channel gets a clone of the test, so changes in this view do not alter the
            // passed test; test must be an AnalysisTestDocument or the cast yields null. The
            // current count becomes the channel's index, for example 0 for the first channel.
            CompareViewChannel channel = new CompareViewChannel(
                (test as AnalysisTestDocument).Clone() as AnalysisTestDocument, 
                channelName, 
                m_channelList.Count, 
                m_unitService, 
                m_eventAggregator, 
                m_dialogService, 
                m_zpoView, 
                m_slopeRemovalView, 
                isZPOApplied, 
                cloneTest as AnalysisTestDocument,
                m_stringService);

            AddCompareViewChannel(channel);
            // The last added channel with a target unit sets the position axis unit for all
            // channels.
            if (channel.TargetUnit != null)
            {
                m_targetUnit = channel.TargetUnit.Symbol;
            }

            // Set after the channel is added and subscribed, so this change fires
            // FvChannel_PropertyChanged and redraws with the right selection.
            channel.IsSelected = isSelected;
        }

        /// <summary>
        /// Determines whether this instance can delete.
        /// </summary>
        /// <returns>
        ///   <c>true</c> if this instance can delete; otherwise, <c>false</c>.
        /// </returns>
        public bool CanDelete()
        {
            return ShowControlPanel;
        }

        /// <summary>
        /// Determines whether this instance can reset.
        /// </summary>
        /// <returns>
        ///   <c>true</c> if this instance can reset; otherwise, <c>false</c>.
        /// </returns>
        public bool CanReset()
        {
            // Reads the view, not the list; before any view is set there is nothing to reset.
            return m_channels != null && m_channels.Count > 0;
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Updates the plot.
        /// </summary>
        /// <param name="resetAxis">if set to <c>true</c> [reset axis].</param>
        public void UpdatePlot(bool resetAxis = true)
        {
            if (resetAxis)
            {
                // Clearing the stored range makes the guard below skip the zoom, so the new axis
                // autoscales.
                m_maxX = m_minX = 0;
            }

            PlotModel plot = new PlotModel();

            string xDimension = string.Empty;

            // Remove plot border from graph
            plot.PlotAreaBorderThickness = new OxyThickness(0);

            // Remove the legend
            plot.IsLegendVisible = false;
            plot.PlotAreaBorderColor = this.Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);

            // Set up the target position as the horizontal (bottom) axis
            var yAxis = new LinearAxis { Position = AxisPosition.Bottom, Title = m_stringService.GetSettingsCultureString("TargetPosition") };
            yAxis.AxislineColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
            yAxis.TicklineColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
            yAxis.MinorGridlineStyle = LineStyle.Solid;
            yAxis.MinorGridlineColor = GraphStyle.GetInstance().StyleItems.MinGridColour.ToOxyColor();
            yAxis.MajorGridlineStyle = LineStyle.Solid;
            yAxis.MajorGridlineColor = GraphStyle.GetInstance().StyleItems.MajGridColour.ToOxyColor();
            yAxis.TextColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
            yAxis.TitleColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
            yAxis.Key = "X";
            yAxis.Unit = m_targetUnit;
            yAxis.AxislineStyle = LineStyle.Solid;
            yAxis.AxislineThickness = 1.0;
            yAxis.ClipTitle = false;

            LinearAxis yAxisPosition = yAxis;
            // The handler copies the axis range into m_minX and m_maxX whenever it changes, so the
            // next UpdatePlot(false) can restore the user's zoom on the new plot model.
            yAxisPosition.AxisChanged += AxisPos_AxisChanged;
            // A stored range is reapplied only when neither bound is exactly zero, so a range
            // ending at 0 (for example -5 to 0) is not restored and the axis autoscales.
            if (!resetAxis && m_minX != 0 && m_maxX != 0)
            {
                yAxisPosition.Zoom(m_minX, m_maxX);
            }

            plot.Axes.Add(yAxisPosition);

            // Create a list of axis
            List<Axis> axes = this.m_channelList
                .Where(axis => axis.IsSelected)
                .GroupBy(axis => axis.YAxis.Unit, axis => axis.YAxis)
                .Select(g => g.FirstOrDefault())
                .ToList();

            int axIndex = 0;

            foreach (var ax in axes)
            {
                ax.TicklineColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
                ax.AxislineColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
                ax.TitleColor = ax.TextColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
                // Axes alternate sides: first, third and fifth go left, second and fourth go
                // right.
                if (axIndex % 2 == 0)
                {
                    ax.Position = AxisPosition.Left;
                }
                else
                {
                    ax.Position = AxisPosition.Right;
                }

                // Each value axis gets a horizontal line at 0, tied to it through its key.
                this.AddZeroLineAnnotation(plot, ax.Key);
                plot.Axes.Add(ax);

                // If the unit is neither a length nor an angle unit the result is empty and the
                // axis keeps its existing title.
                xDimension = this.GetAxisMeasurementType(ax.Unit);
                if (!string.IsNullOrEmpty(xDimension))
                {
                    ax.Title = xDimension;
                }

                axIndex++;
            }

            List<CompareViewSeries> seriesInfo = this.GetCompareViewSeriesInformation();
            this.AddSeriesToPlot(plot, seriesInfo);

            // Builds a second, separate list rather than reusing seriesInfo, so the bound
            // collection does not share objects with the one used for tracker keys.
            CompareViewSeriesInformation = new ListCollectionView(GetCompareViewSeriesInformation());
            // Assigning GraphData last raises the change only after the plot is fully built, so
            // the view never binds to a half-filled model.
            GraphData = plot;
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.PrintCommand = null;
                this.ViewPdfCommand = null;
                this.m_resetCommand = null;
                this.m_deleteChannelCommand = null;
                this.m_addMoreChannels = null;
                this.m_closeCompareViewCommand = null;
                // Without unsubscribing, settings changes would keep reaching this instance after
                // disposal.
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
            }
        }

        /// <summary>
        /// Finds the series points using the unit service so that we plot the correct values.
        /// </summary>
        /// <param name="ch">The channel.</param>
        /// <param name="series">The series.</param>
        private static void FindSeriesPoints(CompareViewChannel ch, GraphSeries series)
        {
            // Tracker shows only real measured points, not interpolated values between them.
            series.Series.CanTrackerInterpolatePoints = false;

            for (int i = 0; i < series.Series.Points.Count; i++)
            {
                // Points are rebuilt as Measurement values in the channel's units and resolutions
                // before plotting; this runs on every redraw on the same series objects.
                Measurement xPoint = new Measurement(series.Series.Points[i].X, ch.TargetUnit, ch.TargetResolution, true);
                Measurement yPoint = new Measurement(series.Series.Points[i].Y, ch.MeasurementUnit, ch.MeasurementResolution, true);

                series.Series.Points[i] = new DataPoint(xPoint.Quantity, yPoint.Quantity);
            }
        }

        /// <summary>
        /// Adds the compare view channel.
        /// </summary>
        /// <param name="channel">The channel.</param>
        private void AddCompareViewChannel(CompareViewChannel channel)
        {
            XDimension = channel.XDimension;
            channel.PropertyChanged += FvChannel_PropertyChanged;

            m_channelList.Add(channel);
            // A new view is created for each add, so the CurrentChanged handler has to be attached
            // again to the new instance.
            this.Channels = new ListCollectionView(m_channelList);
            Channels.CurrentChanged += Channels_CurrentChanged;            
            // The plot is rebuilt from scratch with autoscaled position axis whenever a channel is
            // added.
            UpdatePlot(true);
            // Moving to -1 and then to the last item forces a CurrentChanged even if the position
            // would otherwise look unchanged, so the new channel becomes CurrentChannel.
            Channels.MoveCurrentToPosition(-1);
            PropertyChanged(this, new PropertyChangedEventArgs("Channels"));
            Channels.MoveCurrentToLast();
        }

        /// <summary>
        /// Adds the more channels handler.
        /// </summary>
        private void AddMoreChannelsHandler()
        {
            Dictionary<string, bool> storedChannels = GetChannelsInListBox();
            m_eventAggregator.GetEvent<OnDemandTestBrowserEvent>().Publish(new TestBrowserConfigurationEventArgs(storedChannels));                     
            if (m_channelList.Count > 0)
            {
                this.IsViewPdfEnabled = true;
            }
        }

        /// <summary>
        /// Gets the channels in list box.
        /// </summary>
        /// <returns>returns Dictionary of channels in list box with their checked status</returns>
        private Dictionary<string, bool> GetChannelsInListBox()
        {
            Dictionary<string, bool> storedChannels = new Dictionary<string, bool>();
            List<CompareViewChannel> source = Channels != null ? Channels.SourceCollection as List<CompareViewChannel> : m_channelList;
            // Duplicate display names collapse to one entry; the entry ends up true if any channel
            // with that name is selected.
            if (source.Count() > 0)
            {                
                foreach (CompareViewChannel comp in source)
                {
                    // In some cases deserialising identical tests gives two channels with the same channelname, which throws an exception in the dictionary.
                    // So we ignore second Channel and check status of the first Channel
                    if (!storedChannels.ContainsKey(comp.DisplayName))
                    {
                        storedChannels.Add(comp.DisplayName, comp.IsSelected);
                    }
                    else if (comp.IsSelected && storedChannels[comp.DisplayName] == false)
                    {
                        // Remove and add replace the value so a selected duplicate wins over an
                        // unselected first one.
                        storedChannels.Remove(comp.DisplayName);
                        storedChannels.Add(comp.DisplayName, comp.IsSelected);
                    }
                }
            }

            return storedChannels;
        }

        /// <summary>
        /// Adds the zero line annotation.
        /// </summary>
        /// <param name="plot">The plot.</param>
        /// <param name="axisKey">The axis key.</param>
        private void AddZeroLineAnnotation(PlotModel plot, string axisKey)
        {
            var zeroLineAnnotation = new LineAnnotation();
            zeroLineAnnotation.Type = LineAnnotationType.Horizontal;
            zeroLineAnnotation.Y = 0;
            zeroLineAnnotation.Color = OxyColors.Gray;
            zeroLineAnnotation.LineStyle = LineStyle.Solid;
            zeroLineAnnotation.YAxisKey = axisKey;
            plot.Annotations.Add(zeroLineAnnotation);
        }

        /// <summary>
        /// Adds the zero point offset line annotation.
        /// </summary>
        /// <param name="channel">The channel.</param>
        /// <param name="plot">The plot.</param>
        private void AddZeroPointOffsetLineAnnotation(CompareViewChannel channel, PlotModel plot)
        {
            // A vertical line is drawn only when the working copy stores a zero point offset
            // position, converted to the channel's target unit.
            if (channel != null && channel.AnalysisTestDocumentWorkingCopy != null && channel.AnalysisTestDocumentWorkingCopy.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                LineAnnotation lineAnnotationForZPO = new LineAnnotation();
                lineAnnotationForZPO.StrokeThickness = 2;
                lineAnnotationForZPO.TextColor = OxyColors.Red;
                lineAnnotationForZPO.Text = m_stringService.GetSettingsCultureString("LblZeroLine");
                Measurement xResult = (Measurement)channel.AnalysisTestDocumentWorkingCopy.TestDoc.Result.TestParameters["Zero_point_offset_position"];
                double xvalue = xResult.ToUnit(channel.TargetUnit).Quantity;

                lineAnnotationForZPO.X = xvalue;
                lineAnnotationForZPO.Color = channel.Color.ToOxyColor();
                lineAnnotationForZPO.Type = LineAnnotationType.Vertical;
                plot.Annotations.Add(lineAnnotationForZPO);
            }
        }

        /// <summary>
        /// Handles the CurrentChanged event of the AllBrushes control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void AllBrushes_CurrentChanged(object sender, EventArgs e)
        {
            CompareViewChannel ch = CurrentChannel;
            if (ch != null && AllBrushes.CurrentItem != null)
            {
                ch.Color = AllBrushes.CurrentItem as Brush;
            }
        }

        /// <summary>
        /// All the line styles_s the current changed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void AllLineStyles_CurrentChanged(object sender, EventArgs e)
        {
            CompareViewChannel ch = CurrentChannel;
            if (ch != null && AllLineStyles.CurrentItem != null)
            {
                ch.LineStyle = ((LineStyleImageSource)AllLineStyles.CurrentItem).SeriesLineStyleType;
            }
        }

        /// <summary>
        /// Handles the CurrentChanged event of the AllMarkerTypes control.
        /// </summary>
        private void AllMarkerTypes_CurrentChanged(object sender, EventArgs e)
        {
            CompareViewChannel ch = CurrentChannel;
            if (ch != null && AllMarkerTypes.CurrentItem != null)
            {
                ch.MarkerType = ((MarkerImageSource)AllMarkerTypes.CurrentItem).SeriesMarkerType;
            }
        }

        /// <summary>
        /// Handles the AxisChanged event of the position axis. Stores the axis max and min.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="OxyPlot.Axes.AxisChangedEventArgs"/> instance containing the event data.</param>
        private void AxisPos_AxisChanged(object sender, AxisChangedEventArgs e)
        {
            var ax = sender as LinearAxis;
            if (ax != null)
            {
                m_minX = ax.ActualMinimum;
                m_maxX = ax.ActualMaximum;
            }
        }

        /// <summary>
        /// Handles the CurrentChanged event of the Channels control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void Channels_CurrentChanged(object sender, EventArgs e)
        {
            CurrentChannel = Channels.CurrentItem as CompareViewChannel;
            if (CurrentChannel != null)
            {
                // Subscribes each time a channel becomes current, so a channel selected repeatedly
                // collects more than one subscription.
                CurrentChannel.PropertyChanged += CurrentChannel_PropertyChanged;
            }

            m_resetCommand.RaiseCanExecuteChanged();
            m_deleteChannelCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Closes the compare view handler.
        /// </summary>
        private void CloseCompareViewHandler()
        {
            if (CloseCompareViewEvent != null)
            {
                CloseCompareViewEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Converts the specified color.
        /// </summary>
        /// <param name="color">The color.</param>
        /// <returns>Converted OxyColor</returns>
        private OxyColor Convert(Color color)
        {
            return OxyColor.FromArgb(color.A, color.R, color.G, color.B);
        }

        /// <summary>
        /// Converts to default.
        /// </summary>
        /// <param name="color">The color.</param>
        /// <returns>Returns converted OxyColor</returns>
        private OxyColor ConvertToDefault(Color color)
        {
            return OxyColor.FromArgb(color.A, color.R, color.G, color.B);
        }

        /// <summary>
        /// Handles the PropertyChanged event of the CurrentChannel control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="PropertyChangedEventArgs" /> instance containing the event data.</param>
        private void CurrentChannel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only selection changes matter here; a channel that has a zero point offset position
            // stored in its parameters is marked as having ZPO applied.
            if (e.PropertyName == "IsSelected")
            {
                PropertyChanged(this, new PropertyChangedEventArgs("ShowControlPanel"));
                m_deleteChannelCommand.RaiseCanExecuteChanged();
                // The working copy is preferred; the original test document is read only when no
                // working copy exists.
                if (CurrentChannel.AnalysisTestDocumentWorkingCopy != null)
                {
                    if (CurrentChannel.AnalysisTestDocumentWorkingCopy.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
                    {
                        CurrentChannel.IsZPOApplied = true;
                        CurrentChannel.ZPOStatus = CurrentChannel.GetZPOStatus();
                    }
                }
                else
                {
                    if (CurrentChannel.TestDocument.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
                    {
                        CurrentChannel.IsZPOApplied = true;
                        CurrentChannel.ZPOStatus = CurrentChannel.GetZPOStatusforRealTestDoc();
                    }
                }
            }
        }

        /// <summary>
        /// Deletes the channel handle.
        /// </summary>
        private void DeleteChannelHandle()
        {
            // Index is taken before the null check; with no current channel IndexOf returns -1 and
            // nothing is removed.
            int currentPosition = m_channelList.IndexOf(CurrentChannel);
            if (CurrentChannel != null)
            {
                m_channelList.Remove(CurrentChannel);
                this.Channels = new ListCollectionView(m_channelList);
                if (m_channelList.Count > 0)
                {
                    // Keeps the same position after removal, or clamps to the new last item; for
                    // example removing index 2 of 3 leaves 2 items and selects index 1.
                    if (currentPosition >= m_channelList.Count - 1)
                    {
                        currentPosition = m_channelList.Count - 1;
                    }

                    if (currentPosition < 0)
                    {
                        currentPosition = 0;
                    }

                    // The rebuilt view needs its own CurrentChanged subscription; the view created
                    // in the empty branch gets none.
                    Channels.CurrentChanged += Channels_CurrentChanged;                  
                    UpdatePlot(true);
                    PropertyChanged(this, new PropertyChangedEventArgs("ChannelList"));
                    // CurrentChannel is set directly as well as through the view, so the style
                    // pickers follow even if the view does not raise CurrentChanged.
                    CurrentChannel = m_channels.GetItemAt(currentPosition) as CompareViewChannel;
                    Channels.MoveCurrentToPosition(currentPosition);
                }
                else
                {
                    PropertyChanged(this, new PropertyChangedEventArgs("ChannelList"));
                    CurrentChannel = null;
                    // With no channels left, print and preview are disabled until channels are
                    // added again.
                    IsViewPdfEnabled = false;
                    UpdatePlot(true);
                }
            }

            m_resetCommand.RaiseCanExecuteChanged();
            m_deleteChannelCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Handles the PropertyChanged event of a channel and redraws the plot.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="PropertyChangedEventArgs" /> instance containing the event data.</param>
        private void FvChannel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Any channel property change redraws while keeping the current zoom of the position
            // axis.
            UpdatePlot(false);
        }

        /// <summary>
        /// Gets the type of the axis measurement.
        /// </summary>
        /// <param name="unitName">Name of the unit.</param>
        /// <returns>Returns axis measurement type</returns>
        private string GetAxisMeasurementType(string unitName)
        {
            string type = string.Empty;

            // If a symbol exists in both the length and angle catalogs, the angular label wins
            // because it is checked last.
            if (this.m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units.Where(M => M.Value.Symbol == unitName).Select(M => M.Value).FirstOrDefault() != null)
            {
                type = m_stringService.GetString("GraphLinearAxisScale");
            }

            if (this.m_unitService.DimensionCatalog.Dimensions["UT_ANGLE"].Units.Where(M => M.Value.Symbol == unitName).Select(M => M.Value).FirstOrDefault() != null)
            {
                type = m_stringService.GetString("GraphAngularAxisScale");
            }

            return type;
        }

        /// <summary>
        /// Gets the compare view series information.
        /// </summary>
        /// <returns>Returns compare view series information.</returns>
        private List<CompareViewSeries> GetCompareViewSeriesInformation()
        {
            List<CompareViewSeries> seriesInformation = new List<CompareViewSeries>();
            foreach (CompareViewChannel channel in m_channelList)
            {
                if (channel.IsSelected)
                {
                    CompareViewSeries series = new CompareViewSeries();
                    // Removes two characters after the leading '#' of the colour string, turning
                    // an #AARRGGBB form into #RRGGBB.
                    string seriesColor = channel.Color.ToString().Remove(1, 2);
                    series.HexColor = seriesColor;
                    series.Name = channel.DisplayName + " " + channel.TestName;
                    seriesInformation.Add(series);
                }
            }

            return seriesInformation;
        }

        /// <summary>
        /// Populates the style options.
        /// </summary>
        private void PopulateStyleOptions()
        {
            List<MarkerImageSource> seriesMarkerType = new List<MarkerImageSource>();
            List<LineStyleImageSource> lineStyleTypes = new List<LineStyleImageSource>();

            this.AllBrushes = new ListCollectionView(BrushPalette.BrushList.ToList());
            AllBrushes.CurrentChanged += AllBrushes_CurrentChanged;
            // Custom markers are left out of the picker as they have no image of their own.
            foreach (MarkerType marker in Enum.GetValues(typeof(MarkerType)))
            {
                if (marker != MarkerType.Custom)
                {
                    MarkerImageSource markerImage = new MarkerImageSource();
                    markerImage.ImagePath = string.Format(m_markerStyleImagesPath, marker.ToString());
                    markerImage.SeriesMarkerType = marker;
                    seriesMarkerType.Add(markerImage);
                }
            }

            this.AllMarkerTypes = new ListCollectionView(seriesMarkerType);
            AllMarkerTypes.CurrentChanged += AllMarkerTypes_CurrentChanged;

            foreach (LineStyle line in Enum.GetValues(typeof(LineStyle)))
            {
                // Undefined is not offered as a choice of line style.
                if (line != LineStyle.Automatic)
                {
                    LineStyleImageSource lineStyleImage = new LineStyleImageSource();
                    lineStyleImage.ImagePath = String.Format(m_lineStyleImagesPath, line.ToString());
                    lineStyleImage.SeriesLineStyleType = line;
                    lineStyleTypes.Add(lineStyleImage);
                }
            }

            this.AllLineStyles = new ListCollectionView(lineStyleTypes);
            AllLineStyles.CurrentChanged += AllLineStyles_CurrentChanged;
        }

        /// <summary>
        /// Prints the specified preview only.
        /// </summary>
        /// <param name="previewOnly">if set to <c>true</c> [preview only].</param>
        private void Print(bool previewOnly = false)
        {            
            CompareViewPrintModel printModel = new CompareViewPrintModel();
            printModel.LblSeries = m_stringService.GetSettingsCultureString("LblSeries");
            printModel.Series = new List<CompareViewSeries>();
            printModel.LogoPath = Meltazo.Calibration.Valrevia.Infrastructure.Entities.SettingsManager.Instance.LogoPath;
            printModel.ApplicationNameVersion = AssemblyInformationProvider.GetLonsbroughVersion();
            printModel.PrintDate = DateTime.Now.ToString("G");
            AddSeriesToPrintModelForChannel(printModel);
        
            string viewName = @"CompareView.xsl";
            string chartFile = Path.GetTempPath() + "CompareView.png";
            // The graph is exported with black axis styling for printing and switched back right
            // after, so the screen styling is unchanged.
            SwitchToDefaultStyle();
            // Exported at 800 by 600 pixels at 96 dpi on white into a fixed temporary file name,
            // so each print overwrites the previous image.
            PngExporter.Export(GraphData, chartFile, 800, 600, OxyColors.White, 96);
            SwitchToOnyxStyle();
            printModel.ImagePath = chartFile;
            string tempDetailsPath = Path.GetTempPath() + "CompareView.xml";
            string printDetailsPath = Path.GetTempPath() + "CompareView.html";
            PrintDocument<CompareViewPrintModel> printDocument = new PrintDocument<CompareViewPrintModel>(viewName, tempDetailsPath, printDetailsPath);

            printDocument.Header.Title = m_stringService.GetSettingsCultureString("CompareView");
            printDocument.Header.LogoImagePath = Meltazo.Calibration.Valrevia.Infrastructure.Entities.SettingsManager.Instance.LogoPath;

            if (previewOnly)
            {
                printDocument.ViewPdf(printModel, PrintLayout.Portrait);
            }
            else
            {
                printDocument.Print(printModel, PrintLayout.Portrait);
            }

            // Redraws the screen plot so the restored axis colours show.
            GraphData.InvalidatePlot(true);
        }

        /// <summary>
        /// Adds the print.
        /// </summary>
        /// <param name="printModel">The print model.</param>
        private void AddSeriesToPrintModelForChannel(CompareViewPrintModel printModel)
        {
            foreach (CompareViewChannel channel in m_channelList)
            {
                if (channel.IsSelected)
                {
                    CompareViewSeries series = new CompareViewSeries();
                    string seriesColor = channel.Color.ToString().Remove(1, 2);
                    series.HexColor = seriesColor;
                    if (channel.AnalysisTestDocumentWorkingCopy != null && channel.AnalysisTestDocumentWorkingCopy.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
                    {
                        Measurement zpoPosition = (Measurement)channel.AnalysisTestDocumentWorkingCopy.TestDoc.Result.TestParameters["Zero_point_offset_position"];
                        double value = zpoPosition.ToUnit(channel.TargetUnit).Quantity;
                        series.ZPOPosition = m_stringService.GetString("Zero_point_offset_position") + " : " + value.ToString(CultureInfo.CurrentCulture) + " " + channel.TargetUnit.Symbol;
                    }

                    series.Name = channel.DisplayName + " " + channel.TestName;
                    // Slope removal details are printed only when it is applied and both text
                    // parts are present.
                    if (!string.IsNullOrEmpty(channel.SlopeRemovalStatusMethodType) && !string.IsNullOrEmpty(channel.SlopeRemovalStatusAvgType) && channel.IsSlopeRemovalApplied)
                    {
                        series.SlopeRemovalStatusMethodType = channel.SlopeRemovalStatusMethodType;
                        series.SlopeRemovalStatusAvgType = channel.SlopeRemovalStatusAvgType;
                    }

                    printModel.Series.Add(series);
                }
            }
        }

        /// <summary>
        /// Prints the handler.
        /// </summary>
        private void PrintHandler()
        {
            Print();
        }

        /// <summary>
        /// Print Preview the handler.
        /// </summary>
        private void PrintPreviewHandler()
        {
            Print(true);
        }

        /// <summary>
        /// Resets the handler.
        /// </summary>
        private void ResetHandler()
        {
            // Everything is cleared only after the user answers Yes.
            if (m_dialogService.ShowMessage(m_stringService.GetString("CompareResetMessage"), m_stringService.GetString("CompareResetTitle"), MessageBoxImage.Exclamation) == MessageBoxResult.Yes)
            {
                m_channelList.Clear();
                Channels = new ListCollectionView(m_channelList);
                // The cleared view gets the handler again so later channel additions still update
                // CurrentChannel.
                Channels.CurrentChanged += Channels_CurrentChanged;
                CurrentChannel = null;
                XDimension = string.Empty;
                GraphData = new PlotModel();
                PropertyChanged(this, new PropertyChangedEventArgs("ChannelList"));
                m_resetCommand.RaiseCanExecuteChanged();
                m_deleteChannelCommand.RaiseCanExecuteChanged();
                this.IsViewPdfEnabled = false;
                this.CompareViewSeriesInformation = new ListCollectionView(new List<CompareViewSeries>());
            }
        }

        /// <summary>
        /// Sets the current channel styles.
        /// </summary>
        /// <param name="currentChannel">The current channel.</param>
        private void SetCurrentChannelStyles(CompareViewChannel currentChannel)
        {
            // When no entry matches, null is passed and the picker current item is cleared.
            MarkerImageSource markerImageSource = (from n in AllMarkerTypes.Cast<MarkerImageSource>() where n.SeriesMarkerType == currentChannel.MarkerType select n).FirstOrDefault();
            LineStyleImageSource lineStyleImageSource = (from n in AllLineStyles.Cast<LineStyleImageSource>() where n.SeriesLineStyleType == currentChannel.LineStyle select n).FirstOrDefault();

            AllLineStyles.MoveCurrentTo(lineStyleImageSource);
            AllMarkerTypes.MoveCurrentTo(markerImageSource);
            // The brush is matched by reference in the palette list, so a colour not from the
            // palette is not highlighted.
            AllBrushes.MoveCurrentTo(currentChannel.Color);
        }

        /// <summary>
        /// Settingses the changed.
        /// </summary>
        /// <param name="settingsModel">The settings model.</param>
        private void SettingsChanged(Meltazo.Calibration.Valrevia.Infrastructure.Library.Events.SettingsModelPayload settingsModel)
        {
            if (settingsModel.Model != null)
            {
                foreach (var channel in m_channelList)
                {
                    // Display names are rewritten with the new settings before the units and
                    // series are refreshed.
                    channel.DisplayName = Meltazo.Calibration.Valrevia.Infrastructure.Entities.SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);
                    channel.UpdateUnits();
                    if (channel.TargetUnit != null)
                    {
                        m_targetUnit = channel.TargetUnit.Symbol;
                    }      

                    channel.UpdateSeries();
                }

                Channels.Refresh();
                // Units may have changed, so the plot is rebuilt with an autoscaled axis rather
                // than the old zoom.
                UpdatePlot(true);
            }
        }

        /// <summary>
        /// Switches to default style.
        /// </summary>
        private void SwitchToDefaultStyle()
        {
            for (int index = 0; index < GraphData.Axes.Count; index++)
            {
                GraphData.Axes[index].TextColor = OxyColors.Black;
                GraphData.Axes[index].TitleColor = OxyColors.Black;
                GraphData.Axes[index].TicklineColor = OxyColors.Black; 
                GraphData.Axes[index].AxislineColor = OxyColors.Black;
            }
        }

        /// <summary>
        /// Switches to onyx style.
        /// </summary>
        private void SwitchToOnyxStyle()
        {
            for (int index = 0; index < GraphData.Axes.Count; index++)
            {
                GraphData.Axes[index].TextColor = ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);          
                GraphData.Axes[index].TitleColor = ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);              
                GraphData.Axes[index].TicklineColor = ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);
                GraphData.Axes[index].AxislineColor = ConvertToDefault(GraphStyle.GetInstance().StyleItems.DefaultColour);
            }
        }

        /// <summary>
        /// Adds the series to plot.
        /// </summary>
        /// <param name="plot">The plot.</param>
        /// <param name="seriesInfo">The series information.</param>
        private void AddSeriesToPlot(PlotModel plot, List<CompareViewSeries> seriesInfo)
        {
            int channelListCount = 0;
            foreach (CompareViewChannel channel in m_channelList)
            {
                if (channel.IsSelected)
                {
                    int runCount = 0;

                    foreach (GraphSeries series in channel.Runs)
                    {
                        if (series.Visible)
                        {
                            runCount++;
                            FindSeriesPoints(channel, series);
                            plot.Series.Add(series.Series);
                            // seriesInfo holds one entry per selected channel in m_channelList
                            // order, so channelListCount indexes it in step only because both
                            // loops skip unselected channels the same way; every visible run of a
                            // channel gets the same tracker key.
                            plot.Series[plot.Series.Count - 1].TrackerKey = seriesInfo[channelListCount].Name;
                        }
                    }

                    // The zero point offset line is drawn only for channels that put at least one
                    // run on the plot.
                    if (runCount > 0)
                    {
                        this.AddZeroPointOffsetLineAnnotation(channel, plot);
                    }

                    // Advances once per selected channel even when it has no visible runs, keeping
                    // the index aligned with seriesInfo.
                    channelListCount++;
                }
            }
        }

        #endregion
    }
}
