/*
 * Reports the probe-points buffer size by reading cmc.ProbePointsBufferSize while holding the lock
 * on cmc. The value is never cached.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CNC.Buffer.ProbePoint
{
	class ProbePoint :Property
    {
		public ProbePoint(Vallerix.Cmm.Driver.Devices.Cmc cmc) :base(cmc){}

		public int Size
		{
			get
			{
				int size = 0;
				lock (cmc)
				{
					size = cmc.ProbePointsBufferSize;
				}
				return size;
			}
		}
    }
}
