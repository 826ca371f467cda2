/*
 * Plugs the ISO 230-2 (2006) analysis into the host. Analyse runs a new AnalysisService over a
 * test, then shows a graph plot, a triplet plot for bidirectional targets and a statistics table
 * in a view container. Print rebuilds the same models from scratch and writes the selected reports
 * into folders under a given path. Both paths start each model from an uncertainty note kept in
 * m_persistentData under a key built from the test's name, date and operator. Edits to the note
 * come back through isoPlotViewModel_PropertyChanged, which stores them and republishes them so
 * every view model with id "iso" shows the same text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;

using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V2006
{
    public class AnalysisModule : ISortableAnalysisModule, IAnalysisModule, IModule, IDisposable, IAnalysisPrintModule
    {
        #region Members

        private readonly IStringService m_stringService;
        /// <summary>
        /// Returned by Id; the literal is the same for every instance, so it marks the module type
        /// rather than one instance.
        /// </summary>
        private Guid m_id = new Guid("{BB9B5A65-ED16-4B71-A376-AF8A7D57EEEA}");
        private AnalysisTestDocument m_test;
        private IUnityContainer m_container;
        private IEventAggregator m_eventAggregator;
        private IDictionary<string, IAnalysisService> m_analysisServices;
        private IList<IAnalysisSpecification> m_specifications;
        /// <summary>
        /// Notes keyed by GetCurrentTestKey. GettingUnCertaintityData clears the dictionary
        /// whenever a test without an entry is analysed, so it normally holds only the note of the
        /// test analysed last.
        /// </summary>
        private IDictionary<string, string> m_persistentData;
        private int m_poistionRank;
        private bool m_isSelected;
        /// <summary>
        /// Typed as the base statistics model but holds the StatsViewModel made by the last
        /// Analyse; Dispose releases it.
        /// </summary>
        private Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels.StatisticsModel m_isoStatsViewModel;
        /// <summary>
        /// Plot models from the last Analyse; the triplet one stays null until a bidirectional test
        /// is analysed and is not cleared by a later unidirectional one.
        /// </summary>
        private PlotViewModel m_iso2006TripletPlotModel = null;
        private PlotViewModel m_iso2006GraphPlotModel = null;
        /// <summary>
        /// Report keys that Print acts on; Analyse also looks up these strings in the string
        /// service as view titles.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;
        #endregion

        #region Constructor

        public AnalysisModule(IUnityContainer container)
        {
            m_container = container;
            m_stringService = container.Resolve<IStringService>();
            m_eventAggregator = container.Resolve<IEventAggregator>();
            m_isSelected = true;

            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("TripletPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);


            // Exposed through Specifications as this live list, so a caller can add or remove
            // entries.
            m_specifications = new List<IAnalysisSpecification>();
            m_specifications.Add(new StraightnessNotAllowedSpecification());
            m_specifications.Add(new PseudoTargetsAnalysisSpecification());
            m_specifications.Add(new Iso10360AnalysisSpecification());
            m_specifications.Add(new InvalidLicenceSpec());
            m_specifications.Add(new IncompleteTestAnalysisSpecification());

            // Only one service, keyed like Name; Analyse and Print do not read it but each build
            // their own AnalysisService.
            m_analysisServices = new Dictionary<string, IAnalysisService>();
            m_analysisServices.Add("ISO 230-2", new AnalysisService(m_stringService));
            m_persistentData = new Dictionary<string, string>();
        }

        public Dictionary<string, bool> PrintableKeys
        {
            get { return m_printableKeys; }
        }

        #endregion

        #region IAnalysisModule Members

        public Guid Id
        {
            get { return m_id; }
        }

        public string Name
        {
            get
            {
                return "ISO 230-2";
            }
        }

        public string ShortName
        {
            get
            {
                return Name + " " + Year;
            }
        }

        public string Year
        {
            get
            {
                return "2006";
            }
        }

        public string Description
        {
            get
            {
                return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly());
            }
        }

        public string IconPath
        {
            get { return "../Images/Raw.png"; }
        }

        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get { return m_analysisServices; }
        }

        public IList<IAnalysisSpecification> Specifications
        {
            get { return m_specifications; }
        }

        public int PositionRank
        {
            get
            {
                return m_poistionRank;
            }
            set
            {
                m_poistionRank = value;
            }
        }

        public bool IsSelected
        {
            get
            {
                return m_isSelected;
            }
            set
            {
                m_isSelected = value;
            }
        }


        public Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels.StatisticsModel IsoStatsViewModel
        {
            get { return m_isoStatsViewModel; }
        }


        public PlotViewModel IsoTripletPlotModel
        {
            get { return m_iso2006TripletPlotModel; }
        }


        public PlotViewModel IsographPlotModel
        {
            get { return m_iso2006GraphPlotModel; }
        }

        /// <summary>
        /// Ignores test and returns the module's own dictionary rather than a copy, so a caller
        /// that edits it also changes PrintableKeys.
        /// </summary>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            return m_printableKeys;
        }

        /// <summary>
        /// Each key of selectedPrintableReportNames picks a report, and its value, written with
        /// invariant culture, names the subfolder: {"GraphPlotTitle": 2} prints the graph into
        /// modulePrintPath combined with "2". Keys other than the three in m_printableKeys are
        /// ignored, and a null test prints nothing.
        /// </summary>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            if (selectedPrintableReportNames == null || (selectedPrintableReportNames.Count == 0))
                return;

            if (test != null)
            {
                // A fresh service, so printing does not depend on an earlier Analyse call.
                AnalysisService analysisService = new AnalysisService(m_stringService);
                analysisService.Analyse(test, channelName);
                List<string> presentItems = new List<string>(selectedPrintableReportNames.Keys);
                string uncertainty = m_stringService.GetSettingsCultureString("NotTested");
                string storedUncertainty;
                // Same key as GetCurrentTestKey, but built from the test being printed rather than
                // m_test. A test that was not the last one analysed therefore prints with the
                // NotTested text.
                if (m_persistentData.TryGetValue(test.TestDoc.Name + test.TestDoc.Date.ToString("yyyy.MM.dd.HH.mm.ss") + test.TestDoc.Result.Operator, out storedUncertainty))
                {
                    uncertainty = storedUncertainty;
                }

                if (presentItems.Contains("GraphPlotTitle"))
                {
                    // Each report gets a model of its own, released once it has printed; the
                    // fields keep the models bound to the views.
                    var graphPlotModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analysisService, m_eventAggregator, "iso", m_stringService);
                    graphPlotModel.UncertaintyComment = uncertainty;
                    string destinationPath = Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"], CultureInfo.InvariantCulture));
                    if (!Directory.Exists(destinationPath))
                    {
                        Directory.CreateDirectory(destinationPath);
                    }
                    graphPlotModel.Print(destinationPath);
                    graphPlotModel.Dispose();
                }
                // Printed whenever selected, without the IsBidirectional check that Analyse makes
                // before showing this view.
                if (presentItems.Contains("TripletPlotTitle"))
                {
                    var tripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, analysisService, m_eventAggregator, "iso", m_stringService);
                    tripletPlotModel.UncertaintyComment = uncertainty;
                    string destinationPath = Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"], CultureInfo.InvariantCulture));
                    if (!Directory.Exists(destinationPath))
                    {
                        Directory.CreateDirectory(destinationPath);
                    }
                    tripletPlotModel.Print(destinationPath);
                    tripletPlotModel.Dispose();
                }

                if (presentItems.Contains("StatisticsTableTitle"))
                {
                    // Like the view models made in Analyse, each of these starts from the stored
                    // uncertainty note for the test.
                    var printStatsViewModel = new Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels.StatsViewModel(test.TestDoc, channelName, analysisService, m_eventAggregator, "iso", m_stringService);
                    printStatsViewModel.UncertaintyComment = uncertainty;
                    string destinationPath = Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"], CultureInfo.InvariantCulture));
                    if (!Directory.Exists(destinationPath))
                    {
                        Directory.CreateDirectory(destinationPath);
                    }
                    printStatsViewModel.Print(destinationPath);
                    printStatsViewModel.Dispose();
                }
            }
        }

        /// <summary>
        /// Prism's IModule entry point; it does no work, and all setup happens in the constructor.
        /// </summary>
        public void Initialize()
		{
		}

        public void Initialise()
        {
        }

        /// <summary>
        /// Shows the views in the container registered as "DynamicAnalysisContainer" and puts that
        /// container into the test explorer region. The machine, unitChangeService and analysisKey
        /// arguments are not used.
        /// </summary>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }
            IViewContainer container = m_container.Resolve<IViewContainer>("DynamicAnalysisContainer");
            // Must be set before GettingUnCertaintityData runs, because that method builds its key
            // from m_test.
            m_test = test;

            string uncertainty = GettingUnCertaintityData();

            // Sends an empty note with id "iso", which any model still subscribed with that id
            // takes on. The stored note was already read into uncertainty, and the new plot model
            // writes it back through the handler, so the stored text survives this reset.
            m_eventAggregator.GetEvent<UncertaintyChangedEvent>().Publish(new UncertaintyChangedEventArguments("iso", ""));
            var analysisService = new AnalysisService(m_stringService);
            analysisService.Analyse(test, channelName);

            PlotViewModel isoPlotViewModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analysisService, m_eventAggregator, "iso", m_stringService);
            // The handler is attached before UncertaintyComment is set, so this assignment already
            // stores the note and publishes it to the other "iso" models. For the stats model
            // below the order is reversed, and its first assignment publishes nothing.
            isoPlotViewModel.PropertyChanged += isoPlotViewModel_PropertyChanged;
            isoPlotViewModel.UncertaintyComment = uncertainty;
            IView viewPlot = m_container.Resolve<IView>("ISO230_2_2006_PlotView");
            viewPlot.DataContext = isoPlotViewModel;
            container.AddView(viewPlot, m_stringService.GetString("GraphPlotTitle"));
            m_iso2006GraphPlotModel = isoPlotViewModel;
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                PlotViewModel isoTripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, analysisService, m_eventAggregator, "iso", m_stringService);
                isoTripletPlotModel.PropertyChanged += isoPlotViewModel_PropertyChanged;
                isoTripletPlotModel.UncertaintyComment = uncertainty;
			    IView viewTripletPlot = m_container.Resolve<IView>("ISO230_2_2006_PlotView");
                viewTripletPlot.DataContext = isoTripletPlotModel;
                container.AddView(viewTripletPlot, m_stringService.GetString("TripletPlotTitle"));
                m_iso2006TripletPlotModel = isoTripletPlotModel;
            }
            
            StatsViewModel isoStatsViewModel = new StatsViewModel(test.TestDoc, channelName, analysisService, m_eventAggregator, "iso", m_stringService);
            isoStatsViewModel.UncertaintyComment = uncertainty;
            isoStatsViewModel.PropertyChanged += isoPlotViewModel_PropertyChanged;
            IView viewTable = m_container.Resolve<IView>("ISO230_2_2006_Statistics");
            viewTable.DataContext = isoStatsViewModel;
            container.AddView(viewTable, m_stringService.GetString("StatisticsTableTitle"));
            m_isoStatsViewModel = isoStatsViewModel;

            ActivateTheRegion(container);
        }

        /// <summary>
        /// Swaps in the given container under a fixed view name in "TestExplorerDataRegion" and
        /// activates it. An earlier view under that name is removed first, because a Prism region
        /// rejects a second view with a name it already holds. Nothing happens if m_container is
        /// null.
        /// </summary>
        private void ActivateTheRegion(IViewContainer view)
        {
            if (m_container != null)
            {
                IRegionManager regionManager = m_container.Resolve<IRegionManager>();
                IRegion region = regionManager.Regions["TestExplorerDataRegion"];
                object temp = region.GetView("Meltazo anlaysis");

                if (temp != null)
                {
                    region.Remove(temp);
                }

                region.Add(view, "Meltazo anlaysis");
                region.Activate(view);
            }
        }

        /// <summary>
        /// Returns the stored note for the current test, or else the NotTested text. If the test
        /// has no entry, the whole dictionary is cleared and that default is stored under the new
        /// key.
        /// </summary>
        private string GettingUnCertaintityData()
        {
            string uncertaintyCalculationDefault = m_stringService.GetSettingsCultureString("NotTested");

            if (m_persistentData.ContainsKey(GetCurrentTestKey()))
            {
                uncertaintyCalculationDefault = m_persistentData[GetCurrentTestKey()];
            }
            else
            {
                m_persistentData.Clear();
                m_persistentData.Add(GetCurrentTestKey(), uncertaintyCalculationDefault);
            }
            return uncertaintyCalculationDefault;
        }

        public void Unload()
        {
        }

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases the statistics view model from the last Analyse, then calls Unload, which is
        /// empty.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Release managed resources.
                if (m_isoStatsViewModel != null)
                {
                    m_isoStatsViewModel.Dispose();
                }
                this.Unload();
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Joins the name, the date formatted to the second, and the operator with no separator.
        /// Two runs with the same name and operator within one second therefore share a key. m_test
        /// must be set first, which Analyse does.
        /// </summary>
        private string GetCurrentTestKey()
        {
            return m_test.TestDoc.Name + m_test.TestDoc.Date.ToString("yyyy.MM.dd.HH.mm.ss") + m_test.TestDoc.Result.Operator;
        }

        /// <summary>
        /// Handles PropertyChanged from the models that Analyse creates. A changed
        /// UncertaintyComment is stored under the current test's key and republished with id "iso".
        /// The cycle stops because each model's setter raises PropertyChanged only when the value
        /// differs, so once all models hold the text, a republished event changes nothing.
        /// </summary>
        private void isoPlotViewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName.Equals("UncertaintyComment"))
            {
                ISupportUncertainty ivm = sender as ISupportUncertainty;
                if (ivm != null && m_test != null)
                {
                    string key = GetCurrentTestKey();
                    if (m_persistentData.ContainsKey(key))
                    {
                        m_persistentData[key] = ivm.UncertaintyComment;
                    }
                    else
                    {
                        m_persistentData.Add(key, ivm.UncertaintyComment);
                    }

                    var eventPayload = new UncertaintyChangedEventArguments(
                        "iso", 
                        ivm.UncertaintyComment);

                    m_eventAggregator.GetEvent<UncertaintyChangedEvent>().Publish(eventPayload);
                }
            }
        }

        #endregion
    }
}
