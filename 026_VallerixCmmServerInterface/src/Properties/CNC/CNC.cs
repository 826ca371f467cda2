/*
 * Root of the CNC property tree: it owns a Buffer (with Move and ProbePoint) and SoftwareLimits
 * (with Positive and Negative). Both are created with the object and reached only through getters.
 */
using System;
using Vallerix.Cmm.Server.Interface.Properties.CNC.SoftwareLimits;
using Vallerix.Cmm.Server.Interface.Properties.CNC.Buffer;

namespace Vallerix.Cmm.Server.Interface.Properties.CNC
{	
	public class CNC : Property
	{
		private Buffer.Buffer buffer = new Buffer.Buffer();
		private SoftwareLimits.SoftwareLimits softwarelimits = new SoftwareLimits.SoftwareLimits();
		
		public CNC()
		{
		}
		
		public Buffer.Buffer Buffer {
			get { return buffer; }
		}
		
		public SoftwareLimits.SoftwareLimits SoftwareLimits {
			get { return softwarelimits; }
		}
	}
}
