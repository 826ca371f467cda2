namespace Meltazo.Calibration.Valrevia.Infrastructure.Constants
{
    /// <summary>
    /// List of all the prism view names used in shell.
    /// </summary>
    public class ViewNames
    {
        /// <summary>
        /// Name of the landing view
        /// </summary>
        public const string LandingPageView = "LandingPageView";

        /// <summary>
        /// Name of the machine tab.
        /// </summary>
        public const string MachineViewTabName = "Machine";

        /// <summary>
        /// Name of the machine browser tab.
        /// </summary>
        public const string MachineBrowserTabName = "Machine browser";

        /// <summary>
        /// Name of the Test tab view.
        /// </summary>
        public const string TestViewTabName = "Test";

        /// <summary>
        /// Name of the Test Broswer tab view.
        /// </summary>
        public const string TestBrowserTabName = "Test browser";

        /// <summary>
        /// Name of the Measurement tab view.
        /// </summary>
        public const string MeasurementViewTabName = "Measurement: ";

        /// <summary>
        /// Name of the analysis tab view
        /// </summary>
        public const string EvvaRelTabName = "Meltazo anlaysis";

        /// <summary>
        /// Name of the compare view tab
        /// </summary>
        public const string CompareViewTabName = "Compare view";

        /// <summary>
        /// Name of the error compensation tab
        /// </summary>
        public const string ErrorCompViewTabName = "Error Compensation";

        /// <summary>
        /// Name of the test explorer view.
        /// </summary>
        public const string TestExplorer = "TestExplorer";

        /// <summary>
        /// Name of the test explorer header view.
        /// </summary>
        public const string TestExplorerHeader = "TestExplorerHeader";

        /// <summary>
        /// Name of the test explorer toolbar view.
        /// </summary>
        public const string TestExplorerToolbarView = "Test explorer toolbar view";

        /// <summary>
        /// Name of the main region's data view.
        /// </summary>
        public const string TestExplorerData = "TestExplorerData";

        /// <summary>
        /// Name of the test information view.
        /// </summary>
        public const string TestInformationView = "TestInformationView";

        /// <summary>
        /// Name of the settings view.
        /// </summary>
        public const string GlobalSettingsView = "Settings";

        /// <summary>
        /// Name of the Review Toolbar.
        /// </summary>
        public const string ReviewToolbar = "ReviewToolbar";

        /// <summary>
        /// Name of the environment overview Dashboard.
        /// </summary>
        public const string EnvironmentalSensorView = "Environmental sensor view";

        /// <summary>
        /// Name of the environment analysis Dashboard.
        /// </summary>
        public const string EnvironmentalDashboardView = "EnvironmentalDashboardView";

        /// <summary>
        /// Views are resolved by these exact strings; the displayed ones appear as tab titles.
        /// </summary>
        public const string MultiChannelAnalysis = "MultiChannelAnalysis";

        public const string DynamicVelocityView = "DynamicVelocityView";

        public const string ProgressWindow = "ProgressWindow";

        public const string Iso230Part6V2002 = "Iso230-6:2002";

        public const string Squareness = "Squareness";

        public const string StraightnessSquareness = "StraightnessSquareness";

        public const string DiagonalsSquareness = "DiagonalsSquareness";

        public const string DiagonalTypeSelection = "DiagonalTypeSelectionVIew";

        public const string BodyDiagonalaAnalysis = "BodyDiagonalaAnalysis";

        public const string FaceDiagonalaAnalysis = "FaceDiagonalaAnalysis";

        public const string RestoreTestsView = "RestoreTestsView";

        public const string TestExplorerView = "TestExplorerView";

        public const string TestView6DoF = "TestView6DoF";

        public const string EnvironmentalView = "EnvironmentalView";

        public const string MaterialTemperatureEnvironmentalView = "MaterialTemperatureEnvironmentalView";

        public const string SortAnalysisView = "SortAnalysisView";

        public const string ZeroPointOffsetView = "ZeroPointOffsetView";
    }
}
