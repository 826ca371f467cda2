/*
 * Keeps its own copy of a test description and turns a chart run and target into a measurement
 * index and approach direction through LinearAlternateAdapter.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.BusinessEntities.Adapters
{
    public class MeasurementAdapter
    {
        private IList<IMeasurementAdapter> m_adapters;
        private TargetInfo m_specification;

        public MeasurementAdapter(TargetInfo targetInfo, bool containsPaddedRuns)
        {
            m_specification = new TargetInfo(targetInfo);
            if (containsPaddedRuns)
            {
                // Padded runs double the run count, so 3 runs allow run indices up to 6, or up to
                // 12 when the test is bidirectional.
                m_specification.NumberOfRuns *= 2;
            }
            m_adapters = new List<IMeasurementAdapter>();
            m_adapters.Add(new LinearAlternateAdapter());
        }

        public TargetInfo Specification
        {
            get { return m_specification; }
        }

        /// <summary>
        /// Throws ArgumentOutOfRangeException when run lies outside the range set by the copied
        /// specification.
        /// </summary>
        public int GetIndex(int run, int target, out ApproachDirectionKind direction)
        {
            LinearAlternateAdapter newAdaptor = new LinearAlternateAdapter();
            return (newAdaptor.GetIndex(run, target, out direction, m_specification));
        }
    }
}
