/*
 * Builds an OxyPlot preview of one environmental channel from a test document and raises an event
 * when the user asks to open that channel's measurement. The constructor validates its inputs,
 * stores the test and channel, renders the graph once and, when an event aggregator is supplied,
 * subscribes so that every settings change renders it again. RenderGraphPlot clears and rebuilds
 * the shared GraphModel's axes and styling. It then plots either the single channel or, for a
 * material temperature channel, one series for each environmental material temperature channel in
 * the document. CreateSeries converts each logged reading to the unit chosen in settings, rounds
 * it and adds it as a time-stamped point.
 */
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows.Input;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using FireAnalysisEventArgs = Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers.UniqueItemSelectedEventArgs;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// ViewModel to display a preview of a selected environmental sensor
    /// </summary>
    public class EnvironmentSensorPreviewViewModel : BindableBase
    {
        private readonly IStringService m_stringService;
        /// <summary>
        /// m_channel and m_test are set once in the constructor and read by RenderGraphPlot and
        /// CreateSeries on every redraw.
        /// </summary>
        private ChannelInfo m_channel;
        private IUnit m_channelUnit;
        private CultureInfo m_curCulture;
        private IEventAggregator m_eventAggregator;
        private PlotModel m_graphModel;
        private AnalysisTestDocument m_test;

        /// <summary>
        /// Constructor
        /// </summary>
        ///
        /// <param name="test">Test document object</param>
        /// <param name="channelName">Environmental channel name</param>
        /// <param name="eventAggregator">Application level event aggregator is subscribed</param>
        /// <param name="stringService">GUI display name service</param>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public EnvironmentSensorPreviewViewModel(AnalysisTestDocument test, string channelName, IEventAggregator eventAggregator, IStringService stringService)
        {
            // The event aggregator is not guarded; when it is null, the graph is drawn once and is
            // never redrawn on settings changes.
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(test, "test");
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNullOrEmpty(channelName, "channelName");
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(stringService, "stringService");

            m_stringService = stringService;

            // Checked before the channel is looked up, so a missing name fails with a localized
            // message instead of a dictionary lookup error.
            if (!test.TestDoc.Channels.ContainsKey(channelName))
            {
                throw new ArgumentException(m_stringService.GetString("ChanneldoesntExistMessage"));
            }

            IMachineInfo machInfo = test.TestDoc.AxesUnderTest.Machine;
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            // Created before RenderGraphPlot runs, because RenderGraphPlot clears and refills this
            // model rather than replacing it.
            GraphModel = new PlotModel();
            ChannelInfo channel = test.TestDoc.Channels[channelName];
            // These assignments must come before RenderGraphPlot below, which reads both fields.
            m_test = test;
            m_channel = channel;
            m_channelUnit = m_channel.Unit;
            SensorName = m_stringService.GetString("LblSensor") + ": " + m_stringService.GetString(channel.DisplayName);

            m_eventAggregator = eventAggregator;
            RenderGraphPlot();
            if (m_eventAggregator != null)
            {
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            }

            CharDescriptionViewModel charModel = new CharDescriptionViewModel();
            charModel.CharName = channel.DisplayName;

            IList<IMachineAxis> aList = test.TestDoc.AxesUnderTest.Axes;
            // Each axis name is followed by a space, so axes X and Y give "X Y " with a trailing
            // space; a null list leaves the name empty.
            string axisName = string.Empty;

            if (aList != null)
            {
                foreach (IMachineAxis item in aList)
                {
                    axisName += item.Name + " ";
                }
            }

            charModel.AxisName = axisName;
            charModel.TestDate = test.TestDoc.Date;
            // Only the first equipment entry is taken; with none, TestEquipment keeps its default.
            if (test.TestDoc.Result.Equipment.Count > 0)
            {
                charModel.TestEquipment = test.TestDoc.Result.Equipment[0];
            }

            charModel.MachineName = machInfo.Name;

            OpenMeasurementCommand = new DelegateCommand(OpenMeasurementAction);
        }

        /// <summary>
        /// Event is fired when user selects preview
        /// </summary>
        public event EventHandler<FireAnalysisEventArgs> FireAnalysisEvent;

        /// <summary>
        /// Binder for Sensor name(Label) field
        /// </summary>
        public string SensorName { get; set; }

        /// <summary>
        /// Gets or sets GraphModel
        /// </summary>
        public PlotModel GraphModel
        {
            get
            {
                return m_graphModel;
            }

            set
            {
                m_graphModel = value;
                OnPropertyChanged("GraphModel");
            }
        }

        /// <summary>
        /// Gets command to open the measurement
        /// </summary>
        public ICommand OpenMeasurementCommand { get; private set; }

        /// <summary>
        /// Determines if the channel is a material temperature channel
        /// </summary>
        public static bool IsMaterialTemperatureChannel(string channelName)
        {
            // A case-sensitive substring test on the trimmed name, so " MaterialTemperature2 "
            // matches, while null or whitespace-only names return false.
            return !string.IsNullOrWhiteSpace(channelName) && channelName.Trim().Contains("MaterialTemperature");
        }

        /// <summary>
        /// Adds all the material temperature channels and the correct series for each channel.
        /// </summary>
        private void AddAllMaterialTemperatureChannels(DateTimeAxis xAxis)
        {
            // Counts only the matching channels, so the palette colors are used in order from
            // index 0, following the dictionary's enumeration order.
            var seriesNumber = 0;
            foreach (KeyValuePair<string, ChannelInfo> channel in m_test.TestDoc.Channels)
            {
                if (ChannelLibrary.IsEnvironmentalChannel(channel.Value) && IsMaterialTemperatureChannel(channel.Key))
                {
                    CreateSeries(channel.Key, xAxis, seriesNumber);
                    seriesNumber++;
                }
            }
        }

        /// <summary>
        /// Converts WPF Color to OxyColor
        /// </summary>
        private OxyColor Convert(System.Windows.Media.Color color)
        {
            // Copies the alpha, red, green and blue channels unchanged.
            return OxyColor.FromArgb(color.A, color.R, color.G, color.B);
        }

        /// <summary>
        /// Draws the line with markers on the graph given channel name, xAxis and series number used to pick the color
        /// </summary>
        private void CreateSeries(string chanName, DateTimeAxis xAxis, int seriesNumber)
        {
            // The unit is looked up for the plotted channel, but the precision always comes from
            // the previewed channel. All series in the material temperature case therefore round
            // to that one channel's default precision.
            IUnit unit = SettingsManager.Instance.GetEnvironmentalChannelUnit(chanName);
            int precision = m_test.TestDoc.Channels[m_channel.Name].Unit.DefaultPrecision;

            int cnt = 0;

            var lineSeries = new LonsbroughLineSeries(chanName) { Direction = GraphDirectionSense.Forward };

            // Line and markers share one palette color; the palette needs an entry at every
            // seriesNumber passed in.
            lineSeries.Color = BrushPalette.OxyColourPalette[seriesNumber];
            lineSeries.MarkerFill = BrushPalette.OxyColourPalette[seriesNumber];

            foreach (var reading in m_test.TestDoc.Result.EnvironmentalLog[chanName])
            {
                double val;

                Measurement mv = reading.Value.ValueOf;
                mv = mv.ToUnit(unit);
                // Rounds after unit conversion; for example, 21.456 with a precision of 1 becomes
                // 21.5.
                val = Math.Round(mv.Quantity, precision);
                lineSeries.Points.Add(DateTimeAxis.CreateDataPoint(reading.TimeStamp, val));
                cnt++;
            }

            // With one or two readings, the time axis is pinned to a 20-second window centered on
            // the first reading: a first reading at t gives t − 10 s to t + 10 s. With none, or
            // with three or more, the range is left unchanged. When several series are plotted,
            // the last one that pins the axis sets the window.
            if (cnt > 0 && cnt < 3)
            {

                DateTime start = m_test.TestDoc.Result.EnvironmentalLog[chanName][0].TimeStamp;
                DateTime min = start - new TimeSpan(0, 0, 10);
                DateTime max = start + new TimeSpan(0, 0, 10);

                xAxis.Minimum = DateTimeAxis.ToDouble(min);
                xAxis.Maximum = DateTimeAxis.ToDouble(max);
            }

            GraphModel.Series.Add(lineSeries);
        }

        /// <summary>
        /// Called when settings changed.
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            // Redraws the whole graph so that unit, title and time label changes from settings are
            // applied.
            RenderGraphPlot();
        }

        /// <summary>
        /// Notify subscribers to open measurement analysis view
        /// </summary>
        private void OpenMeasurementAction()
        {
            // With no subscriber attached, the command does nothing.
            if (FireAnalysisEvent != null)
            {
                FireAnalysisEvent(this, new FireAnalysisEventArgs(m_channel.Name));
            }
        }

        /// <summary>
        /// Rerender Graph
        /// </summary>
        private void RenderGraphPlot()
        {
            // For a channel that is not environmental, the model keeps whatever it held before; on
            // the first render it stays empty and has no axes.
            if (ChannelLibrary.IsEnvironmentalChannel(m_channel) == false)
            {
                return;
            }

            string chanName = m_channel.Name;

            // Clearing series and axes first keeps repeated renders from settings changes from
            // stacking duplicates onto the model.
            GraphModel.Series.Clear();
            GraphModel.Axes.Clear();
            GraphModel.IsLegendVisible = false;
            GraphModel.InvalidatePlot(true);
            GraphModel.InvalidatePlot(true);

            // The y-axis unit symbol comes from the previewed channel's setting, even when several
            // material temperature series share the axis.
            IUnit unit = SettingsManager.Instance.GetEnvironmentalChannelUnit(chanName);

            DateTimeAxis xAxis = new DateTimeAxis { Title = m_stringService.GetSettingsCultureString("LblTime"), Position = AxisPosition.Bottom };

            var yAxis = new LinearAxis { Position = AxisPosition.Left, Title = string.Empty, Unit = unit.Symbol };
            // Adds 20% of the data range as space below and above the plotted values.
            yAxis.MinimumPadding = 0.2;
            yAxis.MaximumPadding = 0.2;

            GraphModel.Title = m_stringService.GetString(m_channel.DisplayName);
            GraphModel.TitleFontSize = 14.0;
            GraphModel.Axes.Add(xAxis);
            GraphModel.Axes.Add(yAxis);
            GraphModel.DefaultColors = new List<OxyColor>(BrushPalette.OxyColourPalette);
            GraphModel.PlotAreaBorderColor = this.Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
            GraphModel.Legend().LegendTextColor = this.Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
            GraphModel.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;
            GraphModel.TextColor = this.Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
            // Only the two axes just added are present, since the axes were cleared above.
            foreach (var a in GraphModel.Axes)
            {
                a.TicklineColor = this.Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
            }

            // A material temperature channel is never plotted alone; every environmental material
            // temperature channel is drawn together on the shared axes.
            if (!IsMaterialTemperatureChannel(chanName))
            {
                CreateSeries(chanName, xAxis, 0);
            }
            else
            {
                AddAllMaterialTemperatureChannels(xAxis);
            }
        }
    }
}
