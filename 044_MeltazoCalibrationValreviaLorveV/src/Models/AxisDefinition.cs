/*
 * Entity for one machine axis: its name, material expansion coefficient, resolution and the test
 * methods run on it. The constructor creates the list empty and the setter is private, so it is
 * never null.
 */
namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System.Collections.Generic;

    /// <summary>A machine axis and the test methods run on it.</summary>
    public class AxisDefinition : Identifiable
    {
        public AxisDefinition()
        {
            TestMethods = new List<TestMethod>();
        }

        public string AxisName { get; set; }

        public double MaterialExpansionCoefficient { get; set; }

        public double Resolution { get; set; }

        public IList<TestMethod> TestMethods { get; private set; }
    }
}
