/*
 * A measured target point with its value, run and target index, approach direction and order; the
 * copy constructor copies those five fields but not Id, so the copy is saved as a new entity.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class Target : Orderable
    {
        public double Value { get; set; }
        public int RunIndex { get; set; }
        public int TargetIndex { get; set; }
        public ApproachDirectionKind ApproachDirection { get; set; }

        public Target()
        {
        }

        [SuppressMessage( "Microsoft.Design" , "CA1062:Validate arguments of public methods" , MessageId = "0" )]
        public Target( Target target )
        {
            Guard.ArgumentNotNull( target , "target" );

            Value = target.Value;
            RunIndex = target.RunIndex;
            TargetIndex = target.TargetIndex;
            ApproachDirection = target.ApproachDirection;
            Order = target.Order;
        }
    }
}
