namespace Meltazo.Calibration.Valrevia.TestExplorer.Properties
{
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Strongly typed access to Resources.resx (tree node keys and icon keys of the test explorer).
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("Meltazo.Calibration.Valrevia.TestExplorer.Properties.Resources", typeof(Resources).Assembly);
                }

                return resourceMan;
            }
        }

        internal static CultureInfo Culture { get; set; }

        internal static string TreeViewInformationNode { get { return ResourceManager.GetString("TreeViewInformationNode", Culture); } }

        internal static string TreeViewMeasurementNode { get { return ResourceManager.GetString("TreeViewMeasurementNode", Culture); } }

        internal static string TreeViewEnvironmentNode { get { return ResourceManager.GetString("TreeViewEnvironmentNode", Culture); } }

        internal static string InfoIconKey { get { return ResourceManager.GetString("InfoIconKey", Culture); } }

        internal static string MeasurementsIconKey { get { return ResourceManager.GetString("MeasurementsIconKey", Culture); } }

        internal static string EnvironmentIconKey { get { return ResourceManager.GetString("EnvironmentIconKey", Culture); } }

        internal static string MTIconKey { get { return ResourceManager.GetString("MTIconKey", Culture); } }

        internal static string ErrorIconKey { get { return ResourceManager.GetString("ErrorIconKey", Culture); } }

        internal static string WarningIconKey { get { return ResourceManager.GetString("WarningIconKey", Culture); } }
    }
}
