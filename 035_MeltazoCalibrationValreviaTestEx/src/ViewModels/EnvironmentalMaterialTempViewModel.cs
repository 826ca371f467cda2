/*
 * Shows the material temperature sensors of an analysis test as data grids, a time graph and a
 * printed report. The constructor finds environmental channels whose names start with
 * MaterialTemperature. It turns each channel's environmental log into a DataTable of time, value
 * in the current temperature unit, and status, adds one grid view per channel to the view
 * container, and keeps the data in a dictionary keyed by channel name. RenderGraphPlot draws the
 * same logs as one line series per selected run, and selection changes or settings events rebuild
 * the tables and redraw. The print and preview commands reuse the tables as stats tables, export
 * the graph as a PNG and pass a print model to a PrintDocument.
 */
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Unity;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;
using OxyPlot.Wpf;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.TestExplorer.Printing;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// Material temperature view model
    /// </summary>
    public class EnvironmentalMaterialTempViewModel : BindableBase
    {
        #region Fields

        /// <summary>
        /// The channel this view model was opened for; its name also picks the unit for the graph's
        /// value axis and the printed analysis unit.
        /// </summary>
        private readonly ChannelInfo m_channel;
        private readonly IUnit m_channelUnit;
        private readonly Microsoft.Practices.Unity.IUnityContainer m_container;
        private readonly IStringService m_stringService;

        /// <summary>
        /// The test whose channels, environmental log, method and result supply all data shown and
        /// printed here.
        /// </summary>
        private readonly AnalysisTestDocument m_test;

        /// <summary>
        /// Maps each material temperature channel name to a function that returns its display unit.
        /// It is read at lookup time, so a unit change in settings takes effect on the next
        /// rebuild. A name that is not a key throws KeyNotFoundException.
        /// </summary>
        private IDictionary<string, Func<IUnit>> m_sensorsUnitMapping = new Dictionary<string, Func<IUnit>>();

        //This view model manages the below graph model.
        private GraphControlViewModel m_graphModel;

        //** SENSORS TAB ******
        //A container for keeping track of all scale graph related views.
        private IDictionary<string, MaterialTemperatureData> m_materialTemperatureRuns;

        //** GENERAL TAB ******
        //The text displayed in the test notes text box on the general tab.
        private string m_testNotesValue;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// ctor
        /// </summary>
        /// <param name="test"></param>
        /// <param name="channelName"></param>
        public EnvironmentalMaterialTempViewModel(AnalysisTestDocument test,
                                 string channelName,
                                 Microsoft.Practices.Unity.IUnityContainer container,
                                 IViewContainer viewContainer,
                                 Infrastructure.Services.IStringService stringService,
                                 Microsoft.Practices.Prism.PubSubEvents.IEventAggregator eventAggregator = null)
        {
            // The container argument is not checked here, but AddMaterialTemperatureViews resolves
            // views from it later in this constructor.
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(test, "test");
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(channelName, "channelName");
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(viewContainer, "viewContainer");
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(stringService, "stringService");
            // Assigned before the channel check so the ArgumentException message can be localised.
            m_stringService = stringService;

            // Rejects a channel name that is not in the test, before any field that depends on it
            // is set.
            if (!test.TestDoc.Channels.ContainsKey(channelName))
            {
                throw new ArgumentException(m_stringService.GetString("ChanneldoesntExistMessage"));
            }

            m_test = test;
            m_channel = test.TestDoc.Channels[channelName];
            m_channelUnit = m_channel.Unit;
            var machine = test.TestDoc.AxesUnderTest.Machine;

            // The display name is used as a lookup key for a localised string, not shown as is.
            SensorName = m_stringService.GetSettingsCultureString(m_channel.DisplayName);

            m_container = container;
            ViewsContainer = viewContainer;
            // Must run before AddMaterialTemperatureViews and RenderGraphPlot, which look up units
            // by channel name. The channel passed in must therefore be one of the three mapped
            // material temperature names, or rendering throws.
            InitializeSesorUnitMapping();

            // The dictionary and graph model must exist before the views are added and the first
            // render, which read and fill them.
            m_materialTemperatureRuns = new Dictionary<string, MaterialTemperatureData>();

            m_graphModel = new GraphControlViewModel(SettingsManager.Instance.GetCurrentCulture());

            // Without an event aggregator, settings changes such as unit, culture or time format
            // are not picked up after construction.
            if (eventAggregator != null)
            {
                eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            }

            // Builds the runs first, so the first render has selected series to draw.
            AddMaterialTemperatureViews();

            RenderGraphPlot();

            SelectAllCommand = new Microsoft.Practices.Prism.Commands.DelegateCommand(SelectAllHandler);
            SelectInvertCommand = new Microsoft.Practices.Prism.Commands.DelegateCommand(SelectInvertHandler);
            PrintCommand = new Microsoft.Practices.Prism.Commands.DelegateCommand(PrintHandler);
            ViewPdfCommand = new Microsoft.Practices.Prism.Commands.DelegateCommand(PrintPreview);

            //set text
            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(test.TestDoc);
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Kept for binding. Nothing in this class reads or sets it.
        /// </summary>
        public CharDescriptionViewModel CharacteristicDescription { get; set; }

        public GraphControlViewModel GraphModel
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
        /// Wraps the dictionary values in the default WPF collection view, so the list of runs can
        /// bind to the same objects the graph and print code use.
        /// </summary>
        public ICollectionView MaterialTemperatureRuns
        {
            get { return CollectionViewSource.GetDefaultView(m_materialTemperatureRuns.Values); }
        }

        public string OutputFileName { get; set; }

        public ICommand PrintCommand { get; private set; }
        /// <summary>
        /// RunInfo, Targets and TestEquipment are plain bindable slots. Nothing in this class reads
        /// or sets them.
        /// </summary>
        public string RunInfo { get; set; }

        public ICommand SelectAllCommand { get; private set; }

        public ICommand SelectInvertCommand { get; private set; }

        public string SensorName { get; set; }

        public string Targets { get; set; }

        public EquipmentItem TestEquipment { get; set; }

        public string TestNotesValue
        {
            get { return m_testNotesValue; }
            // The assigned value is not stored. The setter reloads the comments from the test
            // document, as the constructor does.
            set
            {
                m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_test.TestDoc);
            }
        }

        public ICommand ViewPdfCommand { get; private set; }

        public IViewContainer ViewsContainer { get; private set; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Populates the environmental log data based on a export data version.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <param name="channelName">Name of the channel.</param>
        /// <returns></returns>
        public MaterialTemperatureData PopulateData(IList<DataViewColumn> data, string channelName)
        {
            var columnNumber = 0;
            var rowNumber = 0;
            var newMeasurement = new MaterialTemperatureData(m_stringService.GetString(channelName));

            var dataTable = new DataTable();
            // Looks up the unit by channel name, so channelName must be one of the mapped material
            // temperature names.
            var unitSymbol = GetCurrentUnitForMeasurement(m_test.TestDoc.Channels[channelName].Name);
            dataTable.TableName = m_stringService.GetSettingsCultureString("RawData") + " (" + unitSymbol.Symbol + ")";
            dataTable.Columns.Add(m_stringService.GetSettingsCultureString("Index"));

            foreach (var item in data)
            {
                // Column names must stay distinct after dots are removed, or DataTable throws
                // DuplicateNameException.
                dataTable.Columns.Add(item.Name.Replace(".", ""));
                rowNumber = item.Values.Count;
                columnNumber++;
            }

            for (int i = 0; i < rowNumber; i++)
            {
                var row = new object[data.Count + 1];
                var columnIndex = 1;
                row[0] = i + 1;
                foreach (var item in data)
                {
                    row[columnIndex] = item.Values[i];
                    columnIndex++;
                }

                dataTable.Rows.Add(row);
            }

            newMeasurement.DataTableObject = dataTable;

            return newMeasurement;
        }

        /// <summary>
        /// Pads the time axis by 10 seconds on each side so the first and last points are not drawn
        /// on the axis edges. For example, readings from 10:00:00 to 10:30:00 give an axis from
        /// 09:59:50 to 10:30:10. With no readings, min and max still hold their MaxValue and
        /// MinValue starting values, so the axis is left to auto-range.
        /// </summary>
        private static void SetMinMaxOfAxis(DateTimeAxis xAxis, DateTime min, DateTime max, int totalNumberOfReadings)
        {
            if (totalNumberOfReadings != 0)
            {
                var endOffset = new TimeSpan(0, 0, 10);
                var startOffset = new TimeSpan(0, 0, 10);
                var realMinDate = min - endOffset;
                var realMaxDate = max + startOffset;
                xAxis.Minimum = DateTimeAxis.ToDouble(realMinDate);
                xAxis.Maximum = DateTimeAxis.ToDouble(realMaxDate);
            }
        }

        /// <summary>
        /// The header cells follow the column order PopulateData produces for these channels:
        /// Index, time, value and status.
        /// </summary>
        private StatsRowModel AddHeadersinMaterialTempStatsTable()
        {
            var measureRow = new StatsRowModel
            {
                FormattedValues =
                        {
                            m_stringService.GetSettingsCultureString("Index"),
                            m_stringService.GetSettingsCultureString("LblTime"),
                            m_stringService.GetSettingsCultureString("LblValue"),
                            m_stringService.GetSettingsCultureString("UI_Analysis_Status")
                        }
            };
            return measureRow;
        }

        ///// <summary>
        ///// This adds a material temperature view to the TabContainer
        ///// </summary>
        private void AddMaterialTemperatureViews()
        {
            m_materialTemperatureRuns.Clear();
            foreach (var envChannelItem in m_test.TestDoc.Channels.Values)
            {
                if (envChannelItem.Kind.Contains("Env"))
                {
                    if (envChannelItem.Name.StartsWith("MaterialTemperature"))
                    {
                        var dataTable = PopulateDataView(envChannelItem.Name);

                        Meltazo.Calibration.Valrevia.Infrastructure.Interfaces.IView dataGridContainer = m_container.Resolve<Meltazo.Calibration.Valrevia.Infrastructure.Interfaces.IView>("LonsbroughDataGridControl");
                        // The MaterialTemperatureData object itself becomes the grid's
                        // DataContext. Later rebuilds swap its table rather than replace the
                        // object, so this binding stays valid.
                        dataGridContainer.DataContext = dataTable;
                        this.ViewsContainer.AddView(dataGridContainer, m_stringService.GetString(envChannelItem.Name));
                        // Selection is set before the PropertyChanged handler is attached, so it
                        // does not trigger a render while runs are still being added. The
                        // constructor renders once after all runs exist.
                        dataTable.IsSelected = true;
                        dataTable.PropertyChanged += new PropertyChangedEventHandler(MaterialTemperatureData_PropertyChanged);
                        // Dictionary.Add throws if two channels share the same Name.
                        m_materialTemperatureRuns.Add(envChannelItem.Name, dataTable);
                    }
                }
            }
        }

        /// <summary>
        /// Copies alpha, red, green and blue channel by channel into an OxyPlot colour.
        /// </summary>
        private OxyColor ConvertToDefault(System.Windows.Media.Color color)
        {
            return OxyColor.FromArgb(color.A, color.R, color.G, color.B);
        }

        /// <summary>
        /// Create list of StatsRowModel for each material temp sensors
        /// </summary>
        /// <returns></returns>
        private List<StatsRowModel> CreateStats(string materialTempName)
        {
            var rowItems = new List<StatsRowModel>();
            // This starting instance is never added to the list. Each data row builds its own row.
            var valueRow = new StatsRowModel();
            if ((m_materialTemperatureRuns.Keys.Contains(materialTempName)))
            {
                rowItems.Add(AddHeadersinMaterialTempStatsTable());
                foreach (DataRow rowData in m_materialTemperatureRuns[materialTempName].DataTableObject.Rows)
                {
                    var i = 0;
                    valueRow = new StatsRowModel();
                    foreach (var item in rowData.ItemArray)
                    {
                        if (i == 1)
                        {
                            var culture = SettingsManager.Instance.GetCurrentCulture();
                            var dateText = string.Empty;
                            if (SettingsManager.Instance.Is24hrTimeStamp)
                            {
                                dateText = Convert.ToDateTime(item, culture).ToString("HH:mm", culture);
                            }
                            else
                            {
                                dateText = Convert.ToDateTime(item, culture).ToString("hh:mm tt", culture);
                            }

                            valueRow.FormattedValues.Add(dateText);
                            i++;
                        }
                        else
                        {
                            valueRow.FormattedValues.Add(item.ToString());
                            i++;
                        }
                    }
                    rowItems.Add(valueRow);
                }
            }
            return rowItems;
        }

        /// <summary>
        /// Throws KeyNotFoundException for a channel name outside the mapping. The unit function
        /// runs on each call, so the current setting is used.
        /// </summary>
        private IUnit GetCurrentUnitForMeasurement(string key)
        {
            return m_sensorsUnitMapping[key]();
        }

        /// <summary>
        /// Always fills exactly three tables, for MaterialTemperature1 to MaterialTemperature3. A
        /// sensor with no run yields an empty table under its title.
        /// </summary>
        private MaterialTemperatureStatsPrintModel GetMaterialTemperatureStatsDataForPrinting()
        {
            var materialTemperatureItems = new MaterialTemperatureStatsPrintModel();

            var firstMaterialTemp = CreateStats("MaterialTemperature1");
            materialTemperatureItems.Table1 = new List<StatsRowModel>(firstMaterialTemp);
            materialTemperatureItems.Table1Title = m_stringService.GetSettingsCultureString("MaterialTemperature1");

            var secondMaterialTemp = CreateStats("MaterialTemperature2");
            materialTemperatureItems.Table2 = new List<StatsRowModel>(secondMaterialTemp);
            materialTemperatureItems.Table2Title = m_stringService.GetSettingsCultureString("MaterialTemperature2");

            var thirdMaterialTemp = CreateStats("MaterialTemperature3");
            materialTemperatureItems.Table3 = new List<StatsRowModel>(thirdMaterialTemp);
            materialTemperatureItems.Table3Title = m_stringService.GetSettingsCultureString("MaterialTemperature3");

            return materialTemperatureItems;
        }

        /// <summary>
        /// Only these three names are mapped. Each returns the temperature unit chosen in settings
        /// at the time of the call.
        /// </summary>
        private void InitializeSesorUnitMapping()
        {
            m_sensorsUnitMapping.Add("MaterialTemperature1", () => { return SettingsManager.Instance.GetTemperatureUnit(); });
            m_sensorsUnitMapping.Add("MaterialTemperature2", () => { return SettingsManager.Instance.GetTemperatureUnit(); });
            m_sensorsUnitMapping.Add("MaterialTemperature3", () => { return SettingsManager.Instance.GetTemperatureUnit(); });
        }

        /// <summary>
        /// Any property change on a run, not only IsSelected, rebuilds the whole graph from the
        /// log.
        /// </summary>
        private void MaterialTemperatureData_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            RenderGraphPlot();
        }

        /// <summary>
        /// Builds and prints or previews the report. The graph is exported to the temp folder as an
        /// 1100 by 800 PNG at 96 dpi, drawn in the white style, and the black screen style is
        /// restored right after. XML and HTML files go to the temp folder, unless OutputFileName is
        /// set, which replaces the HTML path. The print model combines the test, machine, operator,
        /// equipment, run information and the three stats tables.
        /// </summary>
        private void MaterialTemperaturePrint(bool previewOnly)
        {
            var materialTemperatureItems = new MaterialTemperatureStatsPrintModel();

            //MaterialTemperature is added to table as part of material sensors report
            materialTemperatureItems = GetMaterialTemperatureStatsDataForPrinting();

            // draw the 'print' scheme graph and print this (title doesn't need to feature in it)
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            // The export must happen between the two style switches. Otherwise the file carries
            // the on-screen black scheme, or the screen keeps the white one.
            PngExporter.Export(this.GraphModel.GraphData, System.IO.Path.GetTempPath() + "MaterialTemperature_GraphPlot.png", 1100, 800, OxyColors.White, 96);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            var xmlTempPath = Path.GetTempPath() + @"\" + "MaterialTemperature_Print.xml";
            var xslFileName = "MaterialTemperaturePrint.xslt";
            var htmlTemp = Path.GetTempPath() + @"\" + "MaterialTemperature_Print.html";

            if (!String.IsNullOrEmpty(OutputFileName))
            {
                htmlTemp = OutputFileName;
            }

            //Print of Material Temperature is similar to Material sensors,To avoid duplication and traverse merged into same print 
            var printDoc = new Meltazo.Calibration.Valrevia.Infrastructure.Library.Print.PrintDocument<MaterialSensorsPrintModel>(xslFileName,
                                                            xmlTempPath,
                                                            htmlTemp);

            var machine = m_test.TestDoc.AxesUnderTest.Machine;
            var characteristicName = string.Empty;
            var axisName = m_test.TestDoc.AxesUnderTest.Name;
            // The report's analysis unit comes from the current unit of the channel this view
            // model was opened for.
            var esu = GetCurrentUnitForMeasurement(m_channel.Name);

            // Raises a change for TestNotesValue before it is read for the print model.
            OnPropertyChanged<string>(() => TestNotesValue);

            var printData = new MaterialSensorsPrintModel() { AnalysisName = this.SensorName, TestNotes = this.TestNotesValue };
            // CommentExistence is true for any non-null note text, including an empty string.
            printData.CommentExistence = TestNotesValue == null ? false : true;
            printData.MachineName = machine.Name;
            printData.SerialNumber = machine.SerialNumber;
            printData.TestDateValue = m_test.TestDoc.Date;
            printData.AxisName = axisName;
            printData.CharacteristicName = this.SensorName;
            printData.ApplicaitonNameVersion = AssemblyInformationProvider.GetLonsbroughVersion();
            printData.PrintDate = DateTime.Now.ToShortDateString();
            printData.AnalysisUnit = esu.Symbol;
            // characteristicName is never changed from empty, so SlopeRemoved is always printed as
            // an empty string.
            printData.SlopeRemoved = characteristicName;
            printData.CompanyLogo = SettingsManager.Instance.LogoPath;
            printData.Title = m_test.TestDoc.Method.Title;
            printData.StyleSheetPath = SettingsManager.Instance.PrintStylePath;
            printData.MaterialTemperatureStatsData = materialTemperatureItems;

            foreach (var item in m_test.TestDoc.Result.Equipment)
            {
                var eItem = new TestEquipmentPrintItem();
                eItem.SerialNumber = item.DeviceInfo.SerialNumber;
                eItem.Model = m_stringService.TryGetLocalisedString(item.DeviceInfo.Model);
                // Equipment without calibration details is listed with no calibration date.
                if (item.HasCalibrationDetails)
                {
                    eItem.CalibrationDateValue = item.CalibrationInfo.CalibrationDate;
                }

                printData.TestEquipment.Add(eItem);
            }

            printData.UpdateRunInformation(m_test.TestDoc);

            printDoc.Header = new PrintDocumentHeader()
            {
                Title = this.SensorName,
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_test.TestDoc.Name + "   " + m_test.TestDoc.Method.Title,
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.TestDoc.Result.Operator,
                ChannelName = m_channel.DisplayName,
            };
            if (previewOnly)
            {
                printDoc.ViewPdf(printData, PrintLayout.Portrait);
            }
            else
            {
                printDoc.Print(printData, PrintLayout.Portrait);
            }
        }

        /// <summary>
        /// After a settings change, refreshes the localised sensor name. It then rebuilds every run
        /// table in the new unit, culture and time format, and redraws the graph, in that order.
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            SensorName = m_stringService.GetSettingsCultureString(m_channel.DisplayName);
            RecalculateMaterialTemperatureViews();
            RenderGraphPlot();
        }

        ///// <summary>
        ///// Populates the material temperature data by reading the environmental log from test doc.
        ///// </summary>
        ///// <param name="channelName">Name of the channel.</param>
        ///// <returns></returns>
        private MaterialTemperatureData PopulateDataView(string channelName)
        {
            IList<DataViewColumn> data = new List<DataViewColumn>();
            var environmentalLogLength = m_test.TestDoc.Result.EnvironmentalLog[channelName].Count;
            // sunitSymbol, along with the method's target unit it holds, is not used when building
            // the table.
            var sunitSymbol = m_test.TestDoc.Method.TargetInfo.TargetUnit;
            var timeList = new List<string>();
            var contentList = new List<SensorStatus>();
            var tempList = new List<string>();
            var unitSymbol = GetCurrentUnitForMeasurement(m_test.TestDoc.Channels[channelName].Name);
            var culture = SettingsManager.Instance.GetCurrentCulture();
            var decimalPlaces = m_test.TestDoc.Channels[channelName].Unit.DefaultPrecision;

            for (int i = 0; i < environmentalLogLength; i++)
            {
                string roundedDigit;

                var reading = m_test.TestDoc.Result.EnvironmentalLog[channelName][i].Value.ValueOf;
                reading = reading.ToUnit(unitSymbol);
                roundedDigit = reading.ToString(decimalPlaces, culture);
                // The time text uses only the part of the settings date-time format from its first
                // H or h to the end. For example, dd/MM/yyyy HH:mm:ss gives HH:mm:ss. The format
                // must contain an H or h. Otherwise IndexOf returns -1 and Substring throws.
                timeList.Add(m_test.TestDoc.Result.EnvironmentalLog[channelName][i].TimeStamp.ToString(SettingsManager.Instance.DateTimeFormat.Substring(SettingsManager.Instance.DateTimeFormat.IndexOf("H", StringComparison.CurrentCultureIgnoreCase), SettingsManager.Instance.DateTimeFormat.Length - SettingsManager.Instance.DateTimeFormat.IndexOf("H", StringComparison.CurrentCultureIgnoreCase))));
                tempList.Add(roundedDigit);
                contentList.Add(m_test.TestDoc.Result.EnvironmentalLog[channelName][i].Status);
            }

            data.Add(new DataViewColumn(m_stringService.GetSettingsCultureString("LblTime"), timeList));
            data.Add(new DataViewColumn(m_stringService.GetSettingsCultureString(channelName), tempList));
            data.Add(new DataViewColumn(m_stringService.GetSettingsCultureString("UI_Analysis_Status"), contentList));
            return PopulateData(data, channelName);
        }

        private void PrintHandler()
        {
            MaterialTemperaturePrint(false);
        }

        private void PrintPreview()
        {
            MaterialTemperaturePrint(true);
        }

        /// <summary>
        /// Rebuilds the table of each existing run that still has a log entry. Only DataTableObject
        /// is replaced on the existing MaterialTemperatureData, so the grid views bound to those
        /// objects in AddMaterialTemperatureViews keep their DataContext. Runs are not added or
        /// removed here.
        /// </summary>
        private void RecalculateMaterialTemperatureViews()
        {
            foreach (var runItem in m_materialTemperatureRuns)
            {
                if (m_test.TestDoc.Result.EnvironmentalLog.ContainsKey(runItem.Key))
                {
                    var newRunData = new MaterialTemperatureData(runItem.Key);
                    newRunData = PopulateDataView(runItem.Key);
                    runItem.Value.DataTableObject = new DataTable();
                    runItem.Value.DataTableObject = newRunData.DataTableObject;
                }
            }
        }

        /// <summary>
        /// This function creates the graph object that model.
        /// </summary>
        private void RenderGraphPlot()
        {
            var renderingBrushes = BrushPalette.Convert(GraphStyle.GetInstance().StyleItems.AreaGraphColour);
            // We'll modify the graph model rather than creating a new object.
            m_graphModel.Reset();
            var unitSymbol = GetCurrentUnitForMeasurement(m_test.TestDoc.Channels[m_channel.Name].Name);

            var timex = new DateTimeAxis() { Title = m_stringService.GetSettingsCultureString("LblTime"), Position = AxisPosition.Bottom };
            var tempy = new LinearAxis { Position = AxisPosition.Left, Title = m_stringService.GetSettingsCultureString("MaterialTemperature"), Unit = unitSymbol.Symbol };
            timex.AxisTitleDistance = 15;
            tempy.AxisTitleDistance = 15;

            this.m_graphModel.GraphData.Axes.Add(timex);
            this.m_graphModel.GraphData.Axes.Add(tempy);

            // Only the two axes added just above exist after Reset, so both get white tick lines.
            for (int i = 0; i < m_graphModel.GraphData.Axes.Count; i++)
            {
                m_graphModel.GraphData.Axes[i].TicklineColor = OxyColors.White;
            }
            var channel = m_channel.Name;
            var fullStrokeRefChan = this.m_test.TestDoc.Channels[this.m_channel.Name];
            // The current unit is written back onto the test document's channel. Its
            // DefaultPrecision then supplies the rounding used for every series.
            fullStrokeRefChan.Unit = unitSymbol;

            var decimalPlaces = fullStrokeRefChan.Unit.DefaultPrecision;

            var brushIndex = 0;

            // Start at the opposite extremes, so the first reading sets both bounds. They stay
            // unchanged when nothing is plotted, which SetMinMaxOfAxis checks through the reading
            // count.
            var min = DateTime.MaxValue;
            var max = DateTime.MinValue;
            var totalNumberOfReadings = 0;
            foreach (var run in m_materialTemperatureRuns)
            {
                if (this.m_test.TestDoc.Result.EnvironmentalLog.ContainsKey(run.Key))
                {
                    if (run.Value.IsSelected)
                    {
                        LonsbroughLineSeries materialTempSeries = null;
                        var materialTempPoints = new Collection<DataPoint>();

                        materialTempSeries = GraphSeries.GetLineSeries(m_stringService.GetSettingsCultureString(run.Key), 1, ApproachDirectionKind.Forward);

                        foreach (var reading in m_test.TestDoc.Result.EnvironmentalLog[run.Key])
                        {
                            var measurement = reading.Value.ValueOf;
                            measurement = measurement.ToUnit(unitSymbol);

                            double quantity = Math.Round(measurement.Quantity, decimalPlaces);

                            materialTempPoints.Add(DateTimeAxis.CreateDataPoint(reading.TimeStamp, quantity));

                            if (reading.TimeStamp > max)
                            {
                                max = reading.TimeStamp;
                            }

                            if (reading.TimeStamp < min)
                            {
                                min = reading.TimeStamp;
                            }

                            totalNumberOfReadings++;
                        }

                        if (materialTempSeries != null)
                        {
                            materialTempSeries.Points.AddRange(materialTempPoints);
                            materialTempSeries.Visible = true;
                            materialTempSeries.Color = BrushPalette.OxyColourPalette[brushIndex];
                            materialTempSeries.MarkerFill = BrushPalette.OxyColourPalette[brushIndex];
                            this.m_graphModel.AddSeries(materialTempSeries);
                        }
                    }

                    // The colour index advances for every run with a log, selected or not, so a
                    // run keeps the same palette colour when other runs are hidden.
                    brushIndex++;
                }
            }

            SetMinMaxOfAxis(timex, min, max, totalNumberOfReadings);
        }

        /// <summary>
        /// Selects every run. Each run whose IsSelected change raises PropertyChanged triggers a
        /// full redraw through MaterialTemperatureData_PropertyChanged, so the graph may be rebuilt
        /// once per run.
        /// </summary>
        private void SelectAllHandler()
        {
            foreach (var item in m_materialTemperatureRuns.Values)
            {
                item.IsSelected = true;
            }
        }

        /// <summary>
        /// Flips each run's selection. For example, runs 1 and 3 selected with 2 hidden become only
        /// 2 selected. As with select all, each raised change redraws the graph.
        /// </summary>
        private void SelectInvertHandler()
        {
            foreach (var item in m_materialTemperatureRuns.Values)
            {
                item.IsSelected = !item.IsSelected;
            }
        }

        #endregion Methods
    }
}
