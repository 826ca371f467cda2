using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Annotations;
using OxyPlot.Series;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// ViewModel for measurement plot
    /// </summary>
    public class MeasurementPreviewViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Backing field for Open Measurement command
        /// </summary>
        private readonly DelegateCommand m_openMeasurementCommand;

        /// <summary>
        /// Name of selected channel
        /// </summary>
        private readonly string m_channelName;

        /// <summary>
        /// UI Strings
        /// </summary>
        private readonly IStringService m_stringService;

        /// <summary>
        /// Backing field for the plot model
        /// </summary>
        private PlotModel m_plotModel;

        /// <summary>
        /// Test
        /// </summary>
        private readonly AnalysisTestDocument m_test;

        /// <summary>
        /// Property changed event handler
        /// </summary>
        [SuppressMessage("c#", "CS0067")]
        public event PropertyChangedEventHandler PropertyChanged = delegate{};

        /// <summary>
        /// Constructor for new instances of the MeasurementPreviewViewModel class
        /// </summary>
        /// <param name="test">Test </param>
        /// <param name="channelName">Channel name</param>
        /// <param name="eventAggregator">Prism event handler</param>
        /// <param name="stringService">UI Strings</param>
        public MeasurementPreviewViewModel(AnalysisTestDocument test, IMachineInfo machine, string channelName, IEventAggregator eventAggregator, IStringService stringService)
        {
            Guard.ArgumentNotNull(test, nameof(test));    
            Guard.ArgumentNotNullOrEmpty(channelName, nameof(channelName));
            Guard.ArgumentNotNull(stringService, nameof(stringService));
            m_stringService = stringService;

            if (!test.TestDoc.Channels.ContainsKey(channelName))
            {
                throw new ArgumentException(m_stringService.GetString("ChanneldoesntExistMessage"));
            }
            m_channelName = channelName;
            Title = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(test.TestDoc.Channels[m_channelName].DisplayName);

			// Only straightness channels with slope removal enabled and a test not tagged
			// "Incomplete" are detrended; every other case plots the caller's document unchanged.
			if (ChannelLibrary.IsStraightnessChannel(m_channelName))
			{
				if (SettingsManager.Instance.SlopeRemovalEnabled)
				{
					if (String.IsNullOrEmpty(test.TestDoc.SystemTags.FirstOrDefault(c => c.Equals("Incomplete"))))
					{
						// Detrending works on a clone so the caller's document keeps its raw
						// values; from here on m_test may be a different object from the test
						// passed in.
						m_test = test.Clone() as AnalysisTestDocument;
						m_test.Detrend(m_channelName, SettingsManager.Instance.StraightnessDetrendMethod, SettingsManager.Instance.StraightnessAvgType, SettingsManager.Instance.GetDefaultSlopeUnit());
						if (m_test.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
						{
							// The zero point offset is applied to the cloned document right after
							// detrending, so the preview shows values relative to that position.
							ZeroPointOffsetViewModel zeroPointOffsetViewModel = new ZeroPointOffsetViewModel(m_test.TestDoc, channelName, eventAggregator, stringService);
							zeroPointOffsetViewModel.HandleApplyChangesCommand();
						}
					}
					else
					{
						m_test = test;
					}
				}
				else
				{
					m_test = test;
				}
			}
			else
			{
				m_test = test;
			}
			
			// Title must be set before this call because the plot preview and the y axis both take
			// their caption from it.
			UpdateGraphPlot(m_test);

            m_openMeasurementCommand = new DelegateCommand(OpenMeasurementAction);
        }

        /// <summary>
        /// Event to be fired to indicate a request to open selected channel
        /// </summary>
        public event EventHandler<UniqueItemSelectedEventArgs> FireAnalysisEvent;

        /// <summary>
        /// Gets or sets the graph data
        /// </summary>
        public PlotModel GraphData
        {
            get
            {
                return m_plotModel;
            }
            private set
            {
                m_plotModel = value;
                PropertyChanged(this, new PropertyChangedEventArgs(nameof(GraphData)));
            }
        }

        /// <summary>
        /// Gets the Open Measurement command
        /// </summary>
        public ICommand OpenMeasurementCommand
        {
            get
            {
                return m_openMeasurementCommand;
            }
        }

        /// <summary>
        /// Gets or sets the title of the plot preview
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Updates the graph plot.
        /// </summary>
        /// <param name="test">Test Document containing the measurement(s) to plot</param>
        public void UpdateGraphPlot(AnalysisTestDocument test)
        {            
            PlotModel previewPlot = GraphFactory.CreatePlotPreview(Title);

			int localStyledDigits;
			IUnit localTargetUnit = SettingsManager.Instance.GetLocalTargetUnit(test.TestDoc, out localStyledDigits);
			int channelStyledDigits;
			IUnit measurementUnit = SettingsManager.Instance.GetMeasurementUnit(test.TestDoc.Channels[m_channelName], out channelStyledDigits);
			
			// Min and max start at the opposite extremes so the first point sets both; with no
			// runs or no targets they stay at these sentinels and still become extra gridlines.
			double localMax = System.Double.MinValue;
			double localMin = System.Double.MaxValue;

			for (int i = 0; i < test.TestDoc.Result.Runs.Count; i++)
            {
				ITestRun currentRun = test.TestDoc.Result.Runs[i];

				// The run index is both the legend suffix and the style index, so run 0 is
				// labelled "Run 0".
				LineSeries lineSeries = GraphFactory.CreateLineSeriesGeneral("Run " + i, i);
				
                for (int j = 0; j < currentRun.NominalTargets.Count; j++)
                {
                    double x;
                    double y;

                    // Add data collected for pass
                    Measurement temp = currentRun.NominalTargets[j];
                    temp = temp.ToUnit(localTargetUnit);
                    x = temp.Quantity;
                    // Measurements are read by the same index j as the nominal targets, so each
                    // run must hold at least as many values for this channel as it has targets.
                    temp = currentRun.ChannelMeasurements[m_channelName][j].Value.ValueOf;
                    temp = temp.ToUnit(measurementUnit);
                    y = temp.Quantity;

					// Min and max are taken before rounding, so the extra gridlines sit at the
					// exact extremes while the plotted points are rounded to the display digits.
					if (localMax < y)
					{
						localMax = y;
					}

					if (localMin > y)
					{
						localMin = y;
					}

					// Rounding to the styled digits, e.g. 1.23456 with 3 digits gives 1.235, keeps
					// plotted values consistent with how the unit is displayed elsewhere.
					y = System.Math.Round(y, channelStyledDigits);

					x = Math.Round(x, localStyledDigits);

					lineSeries.Points.Add(new DataPoint(x, y));
                }

                previewPlot.Series.Add(lineSeries);
            }

			LinearAxis yAxis = GraphFactory.CreateLinearAxis(AxisPosition.Left, Title, measurementUnit.Symbol);
			yAxis.IntervalLength = 20;
			// Extra gridlines mark the highest and lowest measured value across all runs.
			yAxis.ExtraGridlines = new double[] { localMax, localMin };

			previewPlot.Axes.Add(yAxis);
			previewPlot.Axes.Add(GraphFactory.CreateLinearAxis(AxisPosition.Bottom, m_stringService.GetSettingsCultureString("AxisPosition"), localTargetUnit.Symbol));

            previewPlot.DefaultColors = new System.Collections.Generic.List<OxyColor>(BrushPalette.OxyColourPalette);
			previewPlot.PlotAreaBorderColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
			previewPlot.Legend().LegendTextColor = this.Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
			previewPlot.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;
            previewPlot.TextColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);

			// Tick colour is set after both axes are added so the loop covers the y and the x
			// axis.
			for (int i = 0; i < previewPlot.Axes.Count; i++)
			{
				previewPlot.Axes[i].TicklineColor = Convert(GraphStyle.GetInstance().StyleItems.DefaultColour);
			}

			// The annotation reads the offset from m_test, not from the test parameter, so it
			// reflects the document stored at construction.
			AddZeroPointOffsetLineAnnotation(m_channelName, previewPlot, localTargetUnit);
			GraphData = previewPlot;
		}

		/// <summary>
		/// Adds a line annotation to indicate the zero point offset position
		/// </summary>
		/// <param name="channelName">The channel test document being analysed</param>
		/// <param name="plotModel">The graph being plotted</param>
		/// <param name="xUnit">The unit being used by the plotted data</param>
		private void AddZeroPointOffsetLineAnnotation(string channelName, PlotModel plotModel, IUnit xUnit)
		{
			if (channelName != null)
			{
				// No line is drawn unless the test carries a zero point offset position parameter.
				if (m_test.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
				{
					LineAnnotation lineAnnotation = new LineAnnotation
					{
						StrokeThickness = 2.0,
						TextColor = OxyPlot.OxyColors.Red,
						Text = m_stringService.GetSettingsCultureString("LblZeroLine")
					};

					// The offset is converted to the same unit as the x axis so the vertical line
					// lines up with the plotted target positions.
					Measurement zeroPointOffsetPosition = (Measurement)m_test.TestDoc.Result.TestParameters["Zero_point_offset_position"];
					double zeroPointOffsetPositionValue = zeroPointOffsetPosition.ToUnit(xUnit).Quantity;

					lineAnnotation.X = zeroPointOffsetPositionValue;

					lineAnnotation.Color = OxyColors.White;
					lineAnnotation.Type = LineAnnotationType.Vertical;
					plotModel.Annotations.Add(lineAnnotation);
				}
			}
		}
		
		/// <summary>
		/// Convert from colour to an oxyColor
		/// </summary>
		/// <param name="color">A colour</param>      
		/// <returns>OxyColor</returns>
		private OxyColor Convert(System.Windows.Media.Color color)
        {
            return OxyColor.FromArgb(color.A, color.R, color.G, color.B);
        }

        /// <summary>
        /// Action to be carried out when Open Measurement command is invoked
        /// </summary>
        private void OpenMeasurementAction()
        {
            // Nothing is raised unless a listener has subscribed, so invoking the command with no
            // subscriber does nothing.
            if(this.FireAnalysisEvent != null)
            this.FireAnalysisEvent(this, new UniqueItemSelectedEventArgs(m_channelName));
        }
    }
}
