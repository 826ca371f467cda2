/*
 * Names a machine by name and serial number; its Axes list is created empty and can only be
 * filled, not replaced.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class MachineDefinition : Identifiable
    {
        public MachineDefinition() => Axes = new List<AxisDefinition>();
        public string MachineName { get; set; }
        public string SerialNumber { get; set; }

        public IList<AxisDefinition> Axes { get; private set; }
    }
}
