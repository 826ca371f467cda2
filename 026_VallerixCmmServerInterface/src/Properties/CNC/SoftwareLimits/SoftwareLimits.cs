/*
 * Pairs a Positive and a Negative coordinate triple. Each is created when the object is built and
 * has no setter, so a SoftwareLimits instance always returns the same two children.
 */
using Vallerix.Cmm.Server.Interface.Properties.CNC.SoftwareLimits.Positive;
using Vallerix.Cmm.Server.Interface.Properties.CNC.SoftwareLimits.Negative;

namespace Vallerix.Cmm.Server.Interface.Properties.CNC.SoftwareLimits
{	
	public class SoftwareLimits : Property
	{
		private Positive.Positive positive = new Positive.Positive();
		private Negative.Negative negative = new Negative.Negative();
														
		public SoftwareLimits()
		{
		}
			
		public Positive.Positive Positive {
			get { return positive; }
		}

		public Negative.Negative Negative {
			get { return negative; }
		}
	}
}
