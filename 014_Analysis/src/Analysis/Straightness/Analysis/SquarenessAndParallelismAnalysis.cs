using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Linq;

namespace Analysis.Straightness.Analysis
{
    /// <summary>
    /// SquarenessAndParallelismAnalysis performs squareness and parallelism
    /// analysis from two straightness traverses
    /// </summary>
    public class SquarenessAndParallelismAnalysis
    {
        /// <summary>
        /// Values for the first and second axis
        /// </summary>
        private double m_angle1;

        private double m_angle2;
        /// <summary>
        /// Unit of PrismError, set only once the analysis has run.
        /// </summary>
        private IUnit m_arcs;
        private IUnit m_micronsPerMetre;

        /// <summary>
        /// Get or Set the Prism Error As Measured in Arc Seconds
        /// </summary>
        public double PrismError { get; set; }

        /// <summary>
        /// Calculate Prism Perpendicularity/Squarneness
        /// </summary>
        /// <param name="test1"></param>
        /// <param name="test2"></param>
        /// <returns></returns>
        public Measurement PerformSquarenessAnalysis(AnalysisTestDocument test1, string chan1Key, 
            AnalysisTestDocument test2, string chan2Key, IUnitService unitService)
        {
            // Peform Analysis
            PerformAnalysis(test1, chan1Key, test2, chan2Key, unitService);
            // Create Local copy of prism error
            Measurement prismError = new Measurement(this.PrismError, m_arcs);
            // Calculate corrected angle
            double corrected = (m_angle1 + m_angle2);
            // Convert To Microns Per Metre
            corrected = prismError.ToUnit(m_micronsPerMetre).Quantity - corrected;
            // return the measurement
            return new Measurement(corrected, m_micronsPerMetre);
        }

        /// <summary>
        /// Calculate Prism Parallelism
        /// </summary>
        /// <param name="test1"></param>
        /// <param name="test2"></param>
        /// <returns></returns>
        public Measurement PerformParallelismAnalysis(AnalysisTestDocument test1, string chan1Key, 
            AnalysisTestDocument test2, string chan2Key, IUnitService unitService)
        {
            // Each public method reruns this, so both angles always come from the tests passed to
            // that call.
            PerformAnalysis(test1, chan1Key, test2, chan2Key, unitService);
            // Parallelism is the difference of the two slopes in microns per metre, e.g. 12 and 4
            // give 8. Swapping the tests flips the sign.
            return new Measurement(m_angle1 - m_angle2, m_micronsPerMetre);
        }
        
        /// <summary>
        /// Calculate Rotational Parallelism
        /// </summary>
        /// <param name="test1"></param>
        /// <param name="test2"></param>
        /// <returns></returns>
        public Measurement PerformRotationalParllelismAnalysis(AnalysisTestDocument test1, string chan1Key, 
            AnalysisTestDocument test2, string chan2Key, IUnitService unitService)
        {
            PerformAnalysis(test1, chan1Key, test2, chan2Key, unitService);
            // Rotational parallelism is the mean of the two slopes, so opposite tilts of equal
            // size cancel, e.g. 12 and -4 give 4 microns per metre.
            return new Measurement((m_angle1 + m_angle2) / 2.0, m_micronsPerMetre);
        }

        /// <summary>
        /// Methood to actually perform analysis from the two traverses
        /// </summary>
        /// <param name="test1"></param>
        /// <param name="chan1Key"></param>
        /// <param name="test2"></param>
        /// <param name="chan2Key"></param>
        /// <param name="unitService"></param>
        private void PerformAnalysis(AnalysisTestDocument test1, string chan1Key, 
            AnalysisTestDocument test2, string chan2Key, IUnitService unitService)
        {
            // Temporary Variables
            double t1 = 0.0;
            double t2 = 0.0;
            // Units
            m_arcs = unitService.FindUnit("arc_seconds", "UT_SQUARENESS");
            // Both units are looked up again on every call, and the public methods read them after
            // this returns, so it has to run first.
            m_micronsPerMetre = unitService.FindUnit("microns_per_metre", "UT_SQUARENESS");
            IUnit micronsPerMetre = SettingsManager.Instance.GetDefaultSlopeUnit();
            // First Sort out x values
            Measurement mt1, mt2;
            // A trend already stored on the channel is used as is; only a channel without one gets
            // a terminal-method trend calculated here.
            if (!test1.TestDoc.Channels[chan1Key].Trend.HasValue)
            {
                // The trend comes back in the default slope unit from settings, so it is converted
                // below before it is compared with the other run.
                mt1 = test1.CalculateTrend(chan1Key, DetrendMethod.EndPointFit, micronsPerMetre);
                // Convert to microns per metre
                mt1 = mt1.ToUnit(m_micronsPerMetre);
                t1 = mt1.Quantity;
            }
            else
            {
                // A stored trend may be in any unit, so it goes through the same conversion as a
                // calculated one.
                mt1 = test1.TestDoc.Channels[chan1Key].Trend.Value;
                // Convert to microns per metre
                mt1 = mt1.ToUnit(m_micronsPerMetre);
                t1 = mt1.Quantity;
            }
            // Second sort out y values
            if (!test2.TestDoc.Channels[chan2Key].Trend.HasValue)
            {
                // Work out trend
                mt2 = test2.CalculateTrend(chan2Key, DetrendMethod.EndPointFit, micronsPerMetre);
                // CConvert to microns per metre
                mt2 = mt2.ToUnit(m_micronsPerMetre);
                t2 = mt2.Quantity;
            }
            else
            {
                // Already Calculated Trend
                mt2 = test2.TestDoc.Channels[chan2Key].Trend.Value;
                // Convert To Micron per metre
                mt2 = mt2.ToUnit(m_micronsPerMetre);
                t2 = mt2.Quantity;
            }

            // calculate slope
            m_angle1 = t1;
            // Both angles are kept in microns per metre, which lets the public methods add or
            // subtract them without converting again.
            m_angle2 = t2;
        }
    }
}

namespace Analysis.Straightness
{
    /// <summary>
    /// This enum selects which type of squareness analysis to run.
    /// </summary>
    public enum AnalysisType
    {
        /// <summary>
        /// Squareness result is the prism error minus the sum of both slopes.
        /// </summary>
        Squareness,
        Parallelism,
        RotationalParallelism
    }
}
