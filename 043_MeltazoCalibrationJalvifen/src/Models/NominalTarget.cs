/*
 * A planned target position together with its place in the sequence; the copy constructor takes
 * Value and Order but not Id, so a copy is saved as a new row.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class NominalTarget : Orderable
    {
        public NominalTarget()
        {
        }

        [SuppressMessage( "Microsoft.Design" , "CA1062:Validate arguments of public methods" , MessageId = "0" )]
        public NominalTarget( NominalTarget target )
        {
            Guard.ArgumentNotNull( target , "target" );
            Value = target.Value;
            Order = target.Order;
        }

        public double Value { get; set; }
    }
}
