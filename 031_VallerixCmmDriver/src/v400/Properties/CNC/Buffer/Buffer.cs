/*
 * Groups the moves buffer and probe-points buffer views under one object. The constructor builds a
 * Move and a ProbePoint on the same cmc, and the two getters return those same instances on every
 * call.
 */
using System;
using Vallerix.Cmm.Driver.v400.Properties.CNC.Buffer.Move;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Driver.v400.Properties.CNC.Buffer.ProbePoint;

namespace Vallerix.Cmm.Driver.v400.Properties.CNC.Buffer
{
	class Buffer: Property
    {
		private Move.Move _move;
		private ProbePoint.ProbePoint _probepoint;
		public Buffer(Vallerix.Cmm.Driver.Devices.Cmc cmc) :base(cmc)
		{ 
		   _move = new Move.Move(cmc); 
		   _probepoint = new ProbePoint.ProbePoint(cmc); 
		}
		
		public Move.Move Move
		{
			get{ return _move;}
		}

		public ProbePoint.ProbePoint ProbePoint
		{
			get{ return _probepoint;}
		}
		
    }
}
