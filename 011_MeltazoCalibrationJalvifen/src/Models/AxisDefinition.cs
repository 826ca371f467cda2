using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;



namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// The AxisDefinition handles information about specific machine axis
    /// </summary>
    public class AxisDefinition
    {
        public AxisDefinition() { }

        public string AxisName
        {
            get;
            set;
        }

        public double MaterialExpansionCoefficient
        {
            get;
            set;
        }

        public double Resolution
        {
            get;
            set;
        }

        /// <summary>
        /// The test methods of this axis in the older SQL store (043's CartoDb); get-only, so the
        /// Mongo class map leaves it out.
        /// </summary>
        public IList<TestMethod> TestMethods { get { return m_testMethods; } }

        private readonly List<TestMethod> m_testMethods = new List<TestMethod>();

    }
}
