/*
 * Describes one machine axis with its expansion coefficient and resolution; the TestMethods list
 * starts empty and cannot be replaced from outside.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class AxisDefinition : Identifiable
    {
        public AxisDefinition() => TestMethods = new List<TestMethod>();

        public string AxisName { get; set; }
        public double MaterialExpansionCoefficient { get; set; }
        public double Resolution { get; set; }

        public IList<TestMethod> TestMethods { get; private set; }
    }
}
