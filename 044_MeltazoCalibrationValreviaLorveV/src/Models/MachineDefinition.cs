/*
 * Entity for a machine with its name, serial number and list of axes. The constructor creates the
 * list empty and only it sets Axes, so Axes is never null.
 */
namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System.Collections.Generic;

    /// <summary>A machine and its axes.</summary>
    public class MachineDefinition : Identifiable
    {
        public MachineDefinition()
        {
            Axes = new List<AxisDefinition>();
        }

        public string MachineName { get; set; }

        public string SerialNumber { get; set; }

        public IList<AxisDefinition> Axes { get; private set; }
    }
}
