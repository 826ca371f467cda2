/*
 * Reports the moves buffer size by reading cmc.MovesBufferSize under a lock on cmc. The value is
 * never cached.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CNC.Buffer.Move
{
	class Move :Property
    {
		public Move(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) {}

		public int Size
		{
			get
			{
				int size = 0;
				lock (cmc)
				{
					size = cmc.MovesBufferSize;
				}
				return size;
			}
		}
    }
}
