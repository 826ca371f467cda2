/*
 * Shows one environmental sensor channel of a test document as a time plot and a table of
 * readings, and prints or previews that data as a landscape report. The constructor checks that
 * the channel exists, builds the graph with RenderGraphPlot, then builds the table with
 * PopulateDataView, which goes through PopulateData into DataTableObject. When an event aggregator
 * is given, each settings change reruns the same two steps so that units, culture and time formats
 * follow the current settings. Printing turns the finished DataTableObject into stats rows,
 * exports the graph to a PNG and fills a print model from the test document. RenderGraphPlot
 * writes the settings unit into the test's channel before PopulateDataView reads that unit's
 * precision, so the two calls must stay in this order.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.TestExplorer.Printing;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// Class to wrap read only data.
    /// </summary>
    public class EnvironmentSensorViewModel : BindableBase
    {
        #region fields

        /// <summary>
        /// The channel shown by this view model, taken from the test's Channels dictionary by the
        /// name passed to the constructor.
        /// </summary>
        private readonly ChannelInfo m_channel;
        private readonly IUnit m_channelUnit;
        private readonly IEventAggregator m_eventAggregator;
        /// <summary>
        /// The test document that supplies channels, the environmental log, equipment, machine
        /// details and run details for both the display and the printout.
        /// </summary>
        private readonly ITestDocument m_test;

        private readonly IStringService m_stringService;

        /// <summary>
        /// The table bound to the view; it is replaced as a whole on every PopulateData call.
        /// </summary>
        private DataTable m_dataTable;
        private GraphControlViewModel m_graphModel;
        /// <summary>
        /// Loaded once in the constructor from ModuleTestNoteProvider and read by the print model.
        /// </summary>
        private string m_testNotesValue;

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="EnvironmentSensorViewModel"/> class.
        /// </summary>
        /// <param name = "test">test instance</param>
        /// <param name="channelName">name of the channel to be displayed</param>
        /// <param name = "stringService">Localised string service</param>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors",
            Justification = "Do Not Call Over-ridable Methods In Constructors")]
        public EnvironmentSensorViewModel(ITestDocument test, string channelName, IStringService stringService,
            IEventAggregator eventAggregator = null)
        {
            // The Guard checks throw before any field is set. A missing channel name is then
            // rejected separately, with a localised ArgumentException.
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNullOrEmpty(channelName, "channelName");
            Guard.ArgumentNotNull(stringService, "stringService");

            m_stringService = stringService;
            if (!test.Channels.ContainsKey(channelName))
            {
                throw new ArgumentException(m_stringService.GetString("ChanneldoesntExistMessage"));
            }

            m_test = test;
            m_channel = test.Channels[channelName];
            // This unit is captured once here and is not updated by a settings change. The printed
            // AnalysisUnit reads the current settings unit instead.
            m_channelUnit = m_channel.Unit;
            m_eventAggregator = eventAggregator;

            IMachineInfo machine = test.AxesUnderTest.Machine;
            SensorName = m_stringService.GetSettingsCultureString(m_channel.DisplayName);
            // The graph model must exist before RenderGraphPlot runs, because that method starts
            // by resetting it.
            m_graphModel = new GraphControlViewModel(SettingsManager.Instance.GetCurrentCulture(), null);
            if (m_eventAggregator != null)
            {
                // Without an aggregator the view never subscribes, so settings changes made later
                // do not refresh the plot or the table.
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            }

            // RenderGraphPlot stores the settings unit on the test's channel. PopulateDataView
            // reads its display precision from that stored unit, so the graph has to be built
            // first.
            RenderGraphPlot();
            PopulateDataView();

            string axisName = string.Empty;
            if (test.AxesUnderTest.Axes != null)
            {
                foreach (IMachineAxis axis in test.AxesUnderTest.Axes)
                {
                    // Each axis name is followed by a space, so axes X and Y give "X Y ". No axes
                    // give an empty string.
                    axisName = axisName + axis.Name + " ";
                }
            }

            // CharName takes the raw DisplayName, while SensorName above holds its
            // culture-specific string.
            CharacteristicDescription = new CharDescriptionViewModel
            {
                CharName = m_channel.DisplayName,
                AxisName = axisName,
                TestDate = test.Date,
                MachineName = machine.Name
            };

            GetEquipmentDetails(test);
            // The notes are read here once. The print path raises a change notification for them
            // but does not reload them.
            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(test);
            SetCommandHandler();
        }

        #region public properties

        /// <summary>
        /// Gets or sets the CharacteristicDescription.
        /// </summary>
        public CharDescriptionViewModel CharacteristicDescription { get; set; }

        /// <summary>
        /// Gets or sets the EnvironmentSensorDataTable.
        /// </summary>
        public DataTable DataTableObject
        {
            get { return m_dataTable; }
            set
            {
                m_dataTable = value;
                OnPropertyChanged(() => DataTableObject);
            }
        }

        /// <summary>
        /// Gets or sets the graph.
        /// </summary>
        public GraphControlViewModel GraphModel
        {
            get { return m_graphModel; }
            set
            {
                m_graphModel = value;
                OnPropertyChanged(() => GraphModel);
            }
        }

        /// <summary>
        /// Gets or sets the name of the output file.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Gets the PrintCommand.
        /// </summary>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets or sets the RunInfo.
        /// </summary>
        public string RunInfo { get; set; }

        /// <summary>
        /// Gets or sets the SensorName.
        /// </summary>
        public string SensorName { get; set; }

        /// <summary>
        /// Gets or sets the Targets.
        /// </summary>
        public string Targets { get; set; }

        /// <summary>
        /// Gets or sets the TestEquipment.
        /// </summary>
        public EquipmentItem TestEquipment { get; set; }

        /// <summary>
        /// Gets or sets the test document comments.
        /// </summary>
        /// <value>The m_test document comments.</value>
        public string TestNotesValue
        {
            get { return m_testNotesValue; }
            // The assigned value is ignored: the setter reloads the comments from the test
            // document.
            set { m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_test); }
        }

        /// <summary>
        /// Gets the ViewPdfCommand.
        /// </summary>
        public ICommand ViewPdfCommand { get; private set; }

        /// <summary>
        /// Populates the data in the view.
        /// </summary>
        /// <param name = "data">Data table to view</param>
        public void PopulateData(IList<DataViewColumn> data)
        {
            // Builds a table with a 1-based Index column followed by one column per
            // DataViewColumn, and fills the rows position by position. For example, three columns
            // of five values each give five rows of four cells, indexed 1 to 5.
            int numberOfColumns = 0;
            int numberOfValues = 0;
            var dataTable = new DataTable();

            IUnit environmentalSensorUnit =
                SettingsManager.Instance.GetEnvironmentalChannelUnit(m_test.Channels[m_channel.Name].Name);

            // The table title carries the symbol of the unit from the current settings, so it
            // matches the converted values.
            dataTable.TableName = m_stringService.GetSettingsCultureString("RawData") + " (" +
                                  environmentalSensorUnit.Symbol + ")";

            dataTable.Columns.Add(m_stringService.GetSettingsCultureString("Index"));

            foreach (DataViewColumn column in data)
            {
                // Periods are removed from the column names, so a header such as "Temp." becomes
                // the column "Temp".
                dataTable.Columns.Add(column.Name.Replace(".", string.Empty));
                // The row count comes from the last column's Values.Count. Every column is
                // expected to hold at least that many values, because each row reads the same
                // position from all of them.
                numberOfValues = column.Values.Count;
                numberOfColumns++;
            }

            // No columns or no values give a table that holds only its headers.
            for (int rowCounter = 0; rowCounter < numberOfValues; rowCounter++)
            {
                object[] row = new object[data.Count + 1];
                var columnCounter = 1;
                row[0] = rowCounter + 1;
                foreach (DataViewColumn column in data)
                {
                    row[columnCounter] = column.Values[rowCounter];
                    columnCounter++;
                }

                dataTable.Rows.Add(row);
            }

            // The table is assigned through the property so the view gets a change notification
            // for the new table.
            DataTableObject = dataTable;
        }

        /// <summary>
        /// Adds the header i.e the column names to Environment stats table and adds it to the statsrow model
        /// </summary>
        /// <returns>Table with header values added</returns>
        private StatsRowModel AddHeadersinEnvironmentSensorStatsTable()
        {
            // These four headings follow the column order that PopulateDataView produces: index,
            // time, value, status.
            var header = new StatsRowModel
            {
                FormattedValues =
                {
                    m_stringService.GetSettingsCultureString("Index"),
                    m_stringService.GetSettingsCultureString("LblTime"),
                    m_stringService.GetSettingsCultureString("LblValue"),
                    m_stringService.GetSettingsCultureString("UI_Analysis_Status")
                }
            };
            return header;
        }

        /// <summary>
        /// creates the environment stats table and adds the header and row values to it and returns the statsrow values
        /// </summary>
        /// <returns>Statsrow instance</returns>
        private List<StatsRowModel> CreateStats()
        {
            var statsTableData = new List<StatsRowModel>();
            var statsRow = new StatsRowModel();
            statsTableData.Add(AddHeadersinEnvironmentSensorStatsTable());
            foreach (DataRow row in DataTableObject.Rows)
            {
                int column = 0;
                statsRow = new StatsRowModel();

                foreach (object item in row.ItemArray)
                {
                    // Column 1 holds the time string written by PopulateDataView. It is parsed
                    // back with the current culture and shown as hours and minutes only, for
                    // example "14:05" or "02:05 PM" depending on the 24-hour setting.
                    if (column == 1)
                    {
                        CultureInfo ci = SettingsManager.Instance.GetCurrentCulture();
                        string dateFormat = string.Empty;
                        if (SettingsManager.Instance.Is24hrTimeStamp)
                        {
                            dateFormat = Convert.ToDateTime(item, ci).ToString("HH:mm", ci);
                        }
                        else
                        {
                            dateFormat = Convert.ToDateTime(item, ci).ToString("hh:mm tt", ci);
                        }

                        statsRow.FormattedValues.Add(dateFormat);
                        column++;
                    }
                    else
                    {
                        // The index, value and status cells keep the text they already have in the
                        // table.
                        statsRow.FormattedValues.Add(item.ToString());
                        column++;
                    }
                }

                statsTableData.Add(statsRow);
            }

            return statsTableData;
        }

        /// <summary>
        /// Sends the data to print or print preview engine.
        /// </summary>
        /// <param name="previewOnly">True if we only want a preview</param>
        private void EnvironmentSensorPrint(bool previewOnly)
        {
            // The stats come from the table currently shown, so the printout reflects the latest
            // settings refresh.
            EnvironmentSensorStatsPrintModel environmentSensorStatsData = GetEnvironmentSensorStatsDataForPrinting();

            // The graph switches to the white style only for the export and goes back to black
            // afterwards, so the on-screen plot keeps its style.
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);

            // The PNG is written to the temp folder at 1100 by 800 pixels and 96 dpi, on a white
            // background.
            OxyPlot.Wpf.PngExporter.Export(GraphModel.GraphData, Path.GetTempPath() + "EnvironmentSensor_GraphPlot.png", 1100, 800, OxyColors.White, 96);

            GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            string xmlPath = Path.GetTempPath() + @"\EnvironmentSensor_Print.xml";
            string xsltPath = "EnvironmentSensorPrint.xslt";
            string htmlPath = Path.GetTempPath() + @"\EnvironmentSensor_Print.html";

            // An OutputFileName that is set replaces the temp HTML path, which sends the rendered
            // output to the caller's file.
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                htmlPath = OutputFileName;
            }

            var printer = new PrintDocument<MaterialSensorsPrintModel>(xsltPath, xmlPath, htmlPath);

            // Run information
            IMachineInfo machine = m_test.AxesUnderTest.Machine;
            string slopeRemovedText = string.Empty;
            string axisName = m_test.AxesUnderTest.Name;
            // A change notification for TestNotesValue is raised before the notes are copied into
            // the print model.
            OnPropertyChanged(() => TestNotesValue);

            var printData = new MaterialSensorsPrintModel
            {
                AnalysisName = m_stringService.GetString(m_channel.Name),
                TestNotes = TestNotesValue,
                CommentExistence = TestNotesValue != null ? true : false,
                MachineName = machine.Name,
                SerialNumber = machine.SerialNumber,
                TestDateValue = m_test.Date,
                AxisName = axisName,
                CharacteristicName = SensorName,
                ApplicaitonNameVersion = AssemblyInformationProvider.GetLonsbroughVersion(),
                PrintDate = DateTime.Now.ToShortDateString(),
                AnalysisUnit = SettingsManager.Instance.GetEnvironmentalChannelUnit(m_test.Channels[m_channel.Name].Name).Symbol,
                SlopeRemoved = slopeRemovedText,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                Title = m_test.Method.Title,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                EnvironmentSensorStatsData = environmentSensorStatsData
            };

            // Every equipment item of the test is listed on the report. The calibration date is
            // filled in only when the item has calibration details.
            foreach (EquipmentItem item in m_test.Result.Equipment)
            {
                var testEquipmentItem = new TestEquipmentPrintItem();

                testEquipmentItem.SerialNumber = item.DeviceInfo.SerialNumber;
                testEquipmentItem.Model = m_stringService.TryGetLocalisedString(item.DeviceInfo.Model);

                if (item.HasCalibrationDetails)
                {
                    testEquipmentItem.CalibrationDateValue = item.CalibrationInfo.CalibrationDate;
                }

                printData.TestEquipment.Add(testEquipmentItem);
            }

            // UpdateRunInformation runs after the main fields and the equipment list are set, and
            // takes the run details from the test document.
            printData.UpdateRunInformation(m_test);
            string exePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // LogoPath points to logo.gif beside the executing assembly. CompanyLogo and the
            // header logo use the path from the settings.
            printData.LogoPath = exePath + "\\logo.gif";
            printer.Header = new PrintDocumentHeader
            {
                Title = m_stringService.GetSettingsCultureString(m_channel.Name),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_test.Name + "   " + m_test.Method.Title,
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator,
                ChannelName = m_test.Channels[m_channel.Name].DisplayName
            };

            // The preview and the real print use the same data and the same landscape layout; the
            // flag only picks the output.
            if (previewOnly)
            {
                printer.ViewPdf(printData, PrintLayout.Landscape);
            }
            else
            {
                printer.Print(printData, PrintLayout.Landscape);
            }
        }

        /// <summary>
        /// Prepares the chart and table and saves it in a statsrow instance and adds the row heading to graph data  and return the data
        /// that needs to displayed in print preview
        /// </summary>
        /// <returns>Stats data</returns>
        private EnvironmentSensorStatsPrintModel GetEnvironmentSensorStatsDataForPrinting()
        {
            // The stats rows are copied into a new list for Table1, and the table title is the
            // channel name in the settings culture.
            var envSensorStatsData = new EnvironmentSensorStatsPrintModel();
            List<StatsRowModel> statsTableData = CreateStats();
            envSensorStatsData.Table1 = new List<StatsRowModel>(statsTableData);
            envSensorStatsData.Table1Title = m_stringService.GetSettingsCultureString(m_channel.Name);
            return envSensorStatsData;
        }

        /// <summary>
        /// Get query for equipment details
        /// </summary>
        /// <param name="test">Test document</param>
        private void GetEquipmentDetails(ITestDocument test)
        {
            // The channel is matched to equipment by device serial number. If several items match,
            // the last one wins. If none matches, TestEquipment stays null.
            foreach (EquipmentItem item in test.Result.Equipment)
            {
                if (item.DeviceInfo.SerialNumber.Equals(m_channel.EquipmentItemName))
                {
                    TestEquipment = item;
                }
            }
        }

        /// <summary>
        /// Rebuilds the plot and then the table, in the same order as the constructor, so the unit,
        /// precision and time format follow the new settings.
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            RenderGraphPlot();
            PopulateDataView();
        }

        /// <summary>
        /// Extracts the required data from the test and populates the data in view
        /// </summary>
        private void PopulateDataView()
        {
            IList<DataViewColumn> data = new List<DataViewColumn>();
            // Produces three parallel columns (time, value converted to the settings unit,
            // status), one entry for each log reading, and passes them to PopulateData.
            int logEntries = m_test.Result.EnvironmentalLog[m_channel.Name].Count;
            IList<string> timestamp = new List<string>();
            IList<SensorStatus> status = new List<SensorStatus>();
            IList<string> environmentSensorValues = new List<string>();
            IUnit environmentalSensorUnit =
                SettingsManager.Instance.GetEnvironmentalChannelUnit(m_test.Channels[m_channel.Name].Name);
            CultureInfo cultureInfo = SettingsManager.Instance.GetCurrentCulture();
            // The precision comes from the channel unit that RenderGraphPlot has just set to the
            // settings unit.
            int displayPrecision = m_test.Channels[m_channel.Name].Unit.DefaultPrecision;
            for (int i = 0; i < logEntries; i++)
            {
                string formatted;
                Measurement content = m_test.Result.EnvironmentalLog[m_channel.Name][i].Value.ValueOf;
                // Each reading is converted to the settings unit before it is formatted with that
                // precision and the current culture.
                content = content.ToUnit(environmentalSensorUnit);
                formatted = content.ToString(displayPrecision, cultureInfo);
                // The time format is the part of DateTimeFormat from its first "h" or "H" to its
                // end. For example, "dd/MM/yyyy HH:mm:ss" gives "HH:mm:ss". The setting is
                // expected to contain an hour specifier.
                timestamp.Add(m_test.Result.EnvironmentalLog[m_channel.Name][i].TimeStamp.ToString(SettingsManager.Instance.DateTimeFormat.Substring(SettingsManager.Instance.DateTimeFormat.IndexOf("H", StringComparison.CurrentCultureIgnoreCase),
                SettingsManager.Instance.DateTimeFormat.Length - SettingsManager.Instance.DateTimeFormat.IndexOf("H", StringComparison.CurrentCultureIgnoreCase))));
                environmentSensorValues.Add(formatted);
                status.Add(m_test.Result.EnvironmentalLog[m_channel.Name][i].Status);
            }

            data.Add(new DataViewColumn(m_stringService.GetSettingsCultureString("LblTime"),
                timestamp, 0));
            data.Add(new DataViewColumn(m_stringService.GetSettingsCultureString(m_channel.Name),
                environmentSensorValues, 0));
            data.Add(new DataViewColumn(m_stringService.GetSettingsCultureString("UI_Analysis_Status"),
                status, 0));
            // PopulateData replaces DataTableObject, which raises the change notification for the
            // view.
            PopulateData(data);
        }

        private void PrintHandler()
        {
            EnvironmentSensorPrint(false);
        }

        private void PrintPreview()
        {
            EnvironmentSensorPrint(true);
        }

        private void RenderGraphPlot()
        {
            // Reset clears the earlier plot so that a settings refresh does not stack axes or
            // series.
            GraphModel.Reset();
            IUnit outputunit = SettingsManager.Instance.GetEnvironmentalChannelUnit(m_test.Channels[m_channel.Name].Name);
            DateTimeAxis xAxis = new DateTimeAxis()
            {
                Title = m_stringService.GetSettingsCultureString("LblTime"),
                Position = AxisPosition.Bottom
            };

            LinearAxis yAxis = new LinearAxis
            {
                Position = AxisPosition.Left,
                Title = m_stringService.GetSettingsCultureString(m_test.Channels[m_channel.Name].Name),
                Unit = outputunit.Symbol,
                MinimumPadding = 0.2,
                MaximumPadding = 0.2

            };
            xAxis.AxisTitleDistance = 15;
            yAxis.AxisTitleDistance = 15;
            GraphModel.GraphData.Axes.Add(xAxis);
            GraphModel.GraphData.Axes.Add(yAxis);
            // The tick lines of both axes just added are drawn in white.
            for (var cnt = 0; cnt < GraphModel.GraphData.Axes.Count; cnt++)
            {
                GraphModel.GraphData.Axes[cnt].TicklineColor = OxyColors.White;
            }

            string channelName = m_channel.Name;
            // This writes the settings unit back into the test document's channel, and
            // PopulateDataView later reads its precision from there.
            m_test.Channels[m_channel.Name].Unit = outputunit;
            int maxPrecision = m_test.Channels[m_channel.Name].Unit.DefaultPrecision;
            int environmentalDataPoints = 0;

            foreach (KeyValuePair<string, ChannelInfo> item in m_test.Channels)
            {
                // Only an environmental channel with the same Name as this view's channel gets a
                // series.
                if (!ChannelLibrary.IsEnvironmentalChannel(item.Value) ||
                    (item.Value.Name != m_channel.Name))
                {
                    continue;
                }

                LonsbroughLineSeries logSeries = GraphSeries.GetLineSeries(
                    m_stringService.GetSettingsCultureString(channelName),
                    1,
                    Model.Constants.ApproachDirectionKind.Forward,
                    string.Empty,
                    string.Empty);

                Collection<DataPoint> points = new Collection<DataPoint>();
                foreach (ChannelReading value in m_test.Result.EnvironmentalLog[channelName])
                {
                    Measurement measurement = value.Value.ValueOf;
                    measurement = measurement.ToUnit(outputunit);
                    // Values are converted to the output unit and rounded to its default
                    // precision. With a precision of 1, 21.46 is plotted as 21.5.
                    var convertedValue = Math.Round((double)measurement.Quantity, maxPrecision);
                    points.Add(DateTimeAxis.CreateDataPoint(
                    value.TimeStamp, convertedValue));
                    // The counter is declared outside the loop, so it counts points across every
                    // matching channel.
                    environmentalDataPoints++;
                }

                // Test run where the grid contained 1 or 2 values.  X axis needs to be modified to prevent both values appearing on the
                // plot at the same point.  Only appears to be an issue with the environmental sensors.
                if (environmentalDataPoints > 0 && environmentalDataPoints < 3)
                {
                    DateTime first = m_test.Result.EnvironmentalLog[channelName][0].TimeStamp;
                    DateTime min = first - new TimeSpan(0, 0, 10);
                    DateTime max = first + new TimeSpan(0, 0, 10);
                    xAxis.Minimum = DateTimeAxis.ToDouble(min);
                    xAxis.Maximum = DateTimeAxis.ToDouble(max);
                }

                logSeries.Points.AddRange(points);
                GraphModel.AddSeries(logSeries);
            }
        }

        private void SetCommandHandler()
        {
            // Both commands run the same print routine: PrintCommand sends the report to the
            // printer and ViewPdfCommand only previews it.
            PrintCommand = new DelegateCommand(PrintHandler);
            ViewPdfCommand = new DelegateCommand(PrintPreview);
        }

        #endregion
    }
}
