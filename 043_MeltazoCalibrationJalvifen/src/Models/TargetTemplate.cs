/*
 * Summarizes a target range by first and last value, spacing and resolution.
 * TestMethod.CalculateTargetTemplate fills it from a list: the targets 0, 25, 50, 75, 100 give an
 * interval of |0 − 100| / 4 = 25. The copy constructor leaves Id unset, so a copy is saved as a
 * separate row.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class TargetTemplate : Identifiable
    {
        public TargetTemplate()
        {
        }

        [SuppressMessage( "Microsoft.Design" , "CA1062:Validate arguments of public methods" , MessageId = "0" )]
        public TargetTemplate( TargetTemplate targetTemplate )
        {
            Guard.ArgumentNotNull( targetTemplate , "targetTemplate" );
            FirstTarget = targetTemplate.FirstTarget;
            LastTarget = targetTemplate.LastTarget;
            TargetInterval = targetTemplate.TargetInterval;
            TargetResolution = targetTemplate.TargetResolution;
        }

        public double FirstTarget { get; set; }
        public double LastTarget { get; set; }
        public double TargetInterval { get; set; }
        public double TargetResolution { get; set; }
    }
}
