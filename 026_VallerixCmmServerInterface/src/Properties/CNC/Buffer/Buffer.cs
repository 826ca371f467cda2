/*
 * Groups a Move and a ProbePoint, each created once per Buffer and exposed through getters only,
 * so callers always reach the same instances.
 */
using System;
using Vallerix.Cmm.Server.Interface.Properties.CNC.Buffer.Move;
using Vallerix.Cmm.Server.Interface.Properties.CNC.Buffer.ProbePoint;

namespace Vallerix.Cmm.Server.Interface.Properties.CNC.Buffer
{	
	public class Buffer : Property
	{
		private Move.Move move = new Move.Move();
		private ProbePoint.ProbePoint probepoint = new ProbePoint.ProbePoint();
		
		public Buffer()
		{
		}

		public Move.Move Move {
			get { return move; }
		}
		
		public ProbePoint.ProbePoint ProbePoint {
			get { return probepoint; }
		}

	}
}
