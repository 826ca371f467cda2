/*
 * Property that exposes a single integer Size, readable through a getter only.
 */
using System;

namespace Vallerix.Cmm.Server.Interface.Properties.CNC.Buffer.ProbePoint
{
	public class ProbePoint : Property
	{				
		private int size;

		public ProbePoint()
		{
		}

		public int Size {
			get { return size; }
		}
	}
}
