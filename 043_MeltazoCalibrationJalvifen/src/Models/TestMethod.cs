using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// The description of the test we are wanting to measure.
    /// </summary>
    public class TestMethod : Identifiable
    {
        public TestMethod()
        {
            m_targetSequence = new List<Target>();
            Targets = new List<NominalTarget>();

            TriggerSettings = new TriggerSettings();
            TargetTemplate = new TargetTemplate();
        }

        /// <summary>
        /// Derives the template from the targets themselves. For example, 0, 10, 20, 30 gives first
        /// 0, last 30 and interval 10.
        /// </summary>
        public TestMethod( IEnumerable<double> targets , double targetResolution ) : this( CalculateTargetTemplate( targets , targetResolution ) , targets )
        {
        }

        [SuppressMessage( "Microsoft.Design" , "CA1062:Validate arguments of public methods" , MessageId = "1" )]
        [SuppressMessage( "Microsoft.Design" , "CA1062:Validate arguments of public methods" , MessageId = "0" )]
        public TestMethod( TargetTemplate targetTemplate , IEnumerable<double> targets )
        {
            Guard.ArgumentNotNull( targets , "targets" );
            Guard.ArgumentNotNull( targetTemplate , "targetTemplate" );

            // Stores a copy, so later changes to the template that was passed in do not affect
            // this method.
            TargetTemplate = new TargetTemplate( targetTemplate );

            m_targetSequence = new List<Target>();

            Targets = new List<NominalTarget>();
            TriggerSettings = new TriggerSettings();

            // Order follows the enumeration order, starting at 0.
            int targetSequenceNumber = 0;
            foreach ( double dblTarget in targets )
                Targets.Add( new NominalTarget { Value = dblTarget, Order = targetSequenceNumber++ } );
        }

        public MeasurementMode MeasurementMode { get; set; }

        /// <summary>
        /// No targets gives a default template with all values 0. One target gives interval 0. The
        /// interval uses only the first and last values: (|first − last|) / (count − 1).
        /// </summary>
        public static TargetTemplate CalculateTargetTemplate( IEnumerable<double> targets , double targetResolution )
        {
            if ( targets.Count() == 0 )
                return new TargetTemplate();

            double interval = 0;
            if ( targets.Count() > 1 )
                interval = Math.Abs( targets.First() - targets.Last() ) / ( targets.Count() - 1 );

            return new TargetTemplate()
            {
                FirstTarget = targets.First(),
                LastTarget = targets.Last(),
                TargetInterval = interval,
                TargetResolution = targetResolution
            };
        }

        public TargetTemplate TargetTemplate { get; set; }

        protected void SortNominalTargets()
        {
            // Replaces the list with a new one sorted by Order.
            Targets = Targets.OrderBy( x => x.Order ).ToList();
        }

        /// <summary>The number of runs to perform in the test.</summary>
        public int NumberOfRuns { get; set; }

        /// <summary>True to move the mechanism in both directions along the axis.</summary>
        public bool IsBidirectional { get; set; }

        /// <summary>The targets that the mechanism is to stop at. </summary>
        public IList<NominalTarget> Targets { get; private set; }

        /// <summary>
        /// The generated run sequence. It is not mapped, so it is never persisted.
        /// </summary>
        public IList<Target> TargetSequence { get { return m_targetSequence; } }

        public bool IsMaterialTemperatureFixed { get; set; }

        /// <summary>When IsMaterialTemperatureFixed is true then this is the fixed temperature.</summary>
        public double FixedMaterialTemperature { get; set; }

        public TriggerSettings TriggerSettings { get; set; }

        /// <summary>The overrun that was used.</summary>
        public double Overrun { get; set; }

        /// <summary>
        /// Stored as free text.
        /// </summary>
        public string TargetSequenceKind { get; set; }

        /// <summary>The coefficient of expansion of the material being used.</summary>
        public double MaterialExpansionCoefficient { get; set; }

        public double AveragingPeriod { get; set; }

        // Used by EF to construct the foreign key.
        public AxisDefinition AxisDefinition { get; set; }

        public bool RandomTargets { get; set; }

        private List<Target> m_targetSequence;
    }
}
