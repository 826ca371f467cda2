using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    /// <summary>
    /// This class is default implementation of the IPluginArgument interface.
    /// </summary>
    public class DefaultPluginArguments : IPluginArguments
    {
        public object Data
        {
            get;
            set;
        }
    }
}
