namespace Meltazo.Calibration.Valrevia.Properties
{
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Strongly typed access to Resources.resx (command-line switches and their help text).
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
                    resourceMan = new ResourceManager("Meltazo.Calibration.Valrevia.Properties.Resources", typeof(Resources).Assembly);
                }

                return resourceMan;
            }
        }

        internal static CultureInfo Culture { get; set; }

        internal static string cmdLineArgOpenFile { get { return ResourceManager.GetString("cmdLineArgOpenFile", Culture); } }

        internal static string cmdLineArgOpenDB { get { return ResourceManager.GetString("cmdLineArgOpenDB", Culture); } }

        internal static string cmdLineArgHelpText { get { return ResourceManager.GetString("cmdLineArgHelpText", Culture); } }
    }
}
