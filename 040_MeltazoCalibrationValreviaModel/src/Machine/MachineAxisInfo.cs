/*
 * Pairs an axis name with the id of its machine.
 */
using System;

namespace Meltazo.Calibration.Valrevia.Model.Machine
{
    public class MachineAxisInfo
    {
        public string AxisName { get; set; }
        public Guid MachineID { get; set; }
    }
}
