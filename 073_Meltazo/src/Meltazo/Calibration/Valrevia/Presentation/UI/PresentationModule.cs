/*
 * Maps view interfaces to concrete WPF views in a Unity container, each under a string key, so
 * other code can resolve a view by name. All registration happens in the constructor: it stores
 * the container, calls RegisterServices, and that method ends by calling RegisterMoreServices.
 * Initialize is empty, so every mapping exists as soon as the module is constructed. Unity keys
 * each registration by interface plus name, which is how AnalysisContainer can sit under several
 * names and one name can serve different interfaces.
 */
namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
    using Analyses;
    using Analyses.ISO230_6;
    using Analyses.Squareness;
    using Analysis.Vdi2617.View;
    using ASME_554_Analysis.View;
    using ErrorCompensation;
    using FlatnessAnalysis.View;
    using Iso230.Part2;
    using Iso230.Part2.View;
    using ISO_10360_Analysis;
    using ISO_10360_Analysis.View;

    // PRISM
    using Microsoft.Practices.Prism.Modularity;

    // UNITY
    using Microsoft.Practices.Unity;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Presentation.UI.Analyses.ErrorCompensation;
    using Meltazo.Calibration.Valrevia.Presentation.UI.Controls;
    using Meltazo.Calibration.Valrevia.Presentation.UI.Views;
    using EvvaRel;
    using EvvaRel.View;
    using global::SettingsModule.View;
    using StraightnessDerived.View;
    using VDI_3441_Analysis;
    using VDI_3441_Analysis.View;
    using AnalysisContainer = Meltazo.Calibration.Valrevia.Presentation.UI.Analyses.AnalysisContainer;
    using IView = Meltazo.Calibration.Valrevia.Infrastructure.Interfaces.IView;

    /// <summary>
    /// The presentation unity container/module
    /// </summary>
    public class PresentationModule : IModule
    {
        /// <summary>
        /// The Unity Container
        /// </summary>
        IUnityContainer m_container;

        /// <summary>
        /// Initializes a new instance of the <see cref="PresentationModule"/> class.
        /// </summary>
        /// <param name="container">The container.</param>
        public PresentationModule(IUnityContainer container)
        {
            // The field must be set before RegisterServices runs, since every registration goes
            // through it; a null container fails on the first RegisterType call.
            this.m_container = container;
            // Registering here rather than in Initialize makes the mappings available right after
            // construction.
            this.RegisterServices();
        }

        /// <summary>
        /// Register services with the Unity Container
        /// </summary>
        public void RegisterServices()
        {
            // Each call binds IView plus a name to a type, so resolving IView with "AboutDialog"
            // builds an AboutDialog. With no lifetime manager given, Unity creates a new instance
            // on every resolve.
            this.m_container.RegisterType<IView, AboutDialog>("AboutDialog");
            this.m_container.RegisterType<IView, SoftwareUpdateDialog>("SoftwareUpdateDialog");
            this.m_container.RegisterType<IView, TestExplorerView>("TestExplorerView");
            this.m_container.RegisterType<IView, TestBrowserView>("TestBrowserView");
            this.m_container.RegisterType<IView, AddTestQueryControl>("AddTestQueryControl");
            this.m_container.RegisterType<IView, FileOperationSummary>("FileOperationSummary");
            this.m_container.RegisterType<IView, ReviewNavigationControl>("ReviewNavigationControl");
            this.m_container.RegisterType<IView, TestExplorerToolbar>("TestExplorerToolbar");
            this.m_container.RegisterType<IView, TestExplorerControl>("TestExplorerControl");
            this.m_container.RegisterType<IView, TestConditionsView>("TestConditionsView");
            this.m_container.RegisterType<IView, EnvironmentalDashboardView>("EnvironmentalDashboardView");
            // The key is not the class name. Callers must ask for "MeasurementView" to get a
            // RawMeasurementView; asking for "RawMeasurementView" finds nothing.
            this.m_container.RegisterType<IView, RawMeasurementView>("MeasurementView");
            // This type is resolved as IView, and its explicit IView.DataContext forwards to the
            // control's own DataContext, so a caller can bind it without knowing the concrete
            // type.
            this.m_container.RegisterType<IView, EnvironmentalView>("EnvironmentalView");

            this.m_container.RegisterType<IView, TestInformationView>("TestInformationView");
            this.m_container.RegisterType<IView, LandingPageHeader>("LandingPageHeader");

            this.m_container.RegisterType<IView, TestView6DoF>("TestView6DoF");

            this.m_container.RegisterType<IView, ZeroPointOffsetView>("ZeroPointOffsetView");

            // The key contains a space and a lower-case word, and lookup needs an exact match, so
            // "CompareView" would not resolve this.
            this.m_container.RegisterType<IView, CompareView>("Compare view");

            // This key differs from the class name as well: "SortAnalysisView" yields
            // SortAnalysisModules.
            this.m_container.RegisterType<IView, SortAnalysisModules>("SortAnalysisView");

            // DerivativeView is reached through "DynamicVelocityView", and its container through
            // "DynamicAnalysisContainer" on the next line.
            this.m_container.RegisterType<IView, DerivativeView>("DynamicVelocityView");
            // IViewContainer registrations form a separate set from IView ones, so these must be
            // resolved as IViewContainer.
            this.m_container.RegisterType<IViewContainer, AnalysisContainer>("DynamicAnalysisContainer");

            // AnalysisContainer is bound under several names in this module
            // ("DynamicAnalysisContainer", "ISO230_2_View", "MeltazoAnlaysisView",
            // "ASME_554_Main_View", "FlatnessContainer"). Each name gives a fresh, separate
            // instance of the same type.
            this.m_container.RegisterType<IViewContainer, AnalysisContainer>("ISO230_2_View");
            this.m_container.RegisterType<IView, ISO230_2_PlotView>("ISO230_2_PlotView");
            this.m_container.RegisterType<IView, ISO230_2_Statistics>("ISO230_2_Statistics");
            this.m_container.RegisterType<IView, FileAnalysisBrowser>("FileAnalysisBrowser");

            // VDI2617
            this.m_container.RegisterType<IView, VDI2617_TemplateAnalysisPlotView>("VDI2617_TemplateAnalysisPlotView");
            this.m_container.RegisterType<IView, VDI2617_PlotView>("VDI2617_PlotView");

            // VDI3441
            this.m_container.RegisterType<IView, VDI3441_PlotView>("VDI3441_PlotView");
            this.m_container.RegisterType<IView, VDI3441_StatisticsView>("VDI3441_StatisticsView");

            // Straightness and angular errors
            this.m_container.RegisterType<IView, ParallelismView>("ParallelismView");
            this.m_container.RegisterType<IView, RotationalParallelismView>("RotationalParallelismView");
            this.m_container.RegisterType<IView, SquarenessView>("SquarenessView");

            // ISO230_2_2006
            this.m_container.RegisterType<IView, ISO230_2_2006_PlotView>("ISO230_2_2006_PlotView");
            this.m_container.RegisterType<IView, ISO230_2_2006_Statistics>("ISO230_2_2006_Statistics");

            // EvvaRel
            this.m_container.RegisterType<IViewContainer, AnalysisContainer>("MeltazoAnlaysisView");
            // The container key registered just above is used exactly as spelled; callers must
            // match it character for character.
            this.m_container.RegisterType<IView, RenAnalysisView>("RenAnalysisView");
            this.m_container.RegisterType<IView, MeltazoStatisticsView>("MeltazoStatisticsView");

            // This call completes the registration pass, so the whole set is in place before the
            // constructor returns.
            this.RegisterMoreServices();
        }

        /// <summary>
        /// Register more Services.
        /// </summary>
        private void RegisterMoreServices()
        {
            // The ASME 554 group follows the same pattern as the groups above: one
            // AnalysisContainer key plus one key for each of its two child views.
            this.m_container.RegisterType<IViewContainer, AnalysisContainer>("ASME_554_Main_View");
            this.m_container.RegisterType<IView, ASME_554_Analysis_View>("ASME_554_Analysis_View");
            this.m_container.RegisterType<IView, ASME_554_Statistics_View>("ASME_554_Statistics_View");

            this.m_container.RegisterType<IView, ErrorCompView>("ErrorCompView");
            // ProgressWindow is the only type bound to IProgressView here, so it must be resolved
            // through that interface, not IView.
            this.m_container.RegisterType<IProgressView, ProgressWindow>("ProgressWindow");
            this.m_container.RegisterType<IViewContainer, AnalysisContainer>("FlatnessContainer");

            // The global:: prefix makes the compiler look up Analysis.Flatness.View from the root
            // namespace instead of relative to the current one.
            this.m_container.RegisterType<IView, global::Analysis.Flatness.View.FlatnessStatisticsView>("FlatnessStatisticsView");
            // FlatnessView is bound as IViewContainer, so resolving IView with "FlatnessView"
            // finds no mapping.
            this.m_container.RegisterType<IViewContainer, FlatnessView>("FlatnessView");
            this.m_container.RegisterType<IView, ISO10360_GraphView>("ISO10360_GraphView");
            this.m_container.RegisterType<IView, ISO10360_StatisticsView>("ISO10360_StatisticsView");
            this.m_container.RegisterType<IView, GraphConfiguration>("GraphConfiguration");
            this.m_container.RegisterType<IView, DiagonalsSquarenessView>("DiagonalsSquarenessView");

            // Squareness
            this.m_container.RegisterType<IView, SquarenessAnalysisSelectionView>("SquarenessAnalysisSelectionView");

            // Diagonals
            this.m_container.RegisterType<IView, DiagonalTypeSelectionView>("ISO230_6_DiagonalTypeSelectionView");
            this.m_container.RegisterType<IView, ISO230_6_BodyDigonalAnalysis>("ISO230_6_BodyDigonalAnalysis");
            this.m_container.RegisterType<IView, ISO230_6_FaceDiagonalAnalysis>("ISO230_6_FaceDiagonalAnalysis");

            // Material temperature environmental
            this.m_container.RegisterType<IViewContainer, MaterialTemperatureEnvironmentalView>("MaterialTemperatureEnvironmentalView");
            // From here on keys come from nameof, so each key tracks the class name: renaming a
            // class changes its key, and any caller using a literal string would stop resolving.
            this.m_container.RegisterType<IView, LonsbroughGraphControl>(nameof(LonsbroughGraphControl));
            this.m_container.RegisterType<IView, LonsbroughDataGridControl>(nameof(LonsbroughDataGridControl));
            this.m_container.RegisterType<IView, SettingsView>(nameof(SettingsView));
            this.m_container.RegisterType<IView, PluginsMenuControl>(nameof(PluginsMenuControl));
            this.m_container.RegisterType<IView, TestExplorerHeader>(nameof(TestExplorerHeader));

            // These header and configuration views follow the same nameof pattern, one IView key
            // per class.
            this.m_container.RegisterType<IView, CompareViewHeader>(nameof(CompareViewHeader));
            this.m_container.RegisterType<IView, ErrorCompensationHeader>(nameof(ErrorCompensationHeader));
            this.m_container.RegisterType<IView, NetworkMachineConfigurationView>(nameof(NetworkMachineConfigurationView));
            this.m_container.RegisterType<IView, DeleteMachineConfigurationView>(nameof(DeleteMachineConfigurationView));
            this.m_container.RegisterType<IView, SlopeRemovalView>(nameof(SlopeRemovalView));
            this.m_container.RegisterType<IView, PluginHeaderView>(nameof(PluginHeaderView));
            this.m_container.RegisterType<IView, RestoreTestsView>(nameof(RestoreTestsView));
            this.m_container.RegisterType<IView, SquarenessHeader>(nameof(SquarenessHeader));
        }

        /// <summary>
        /// Initialize the Presentation Module.
        /// </summary>
        public void Initialize()
        {
        }
    }
}
