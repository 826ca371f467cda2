/*
 * Property that exposes a single integer Size through a getter only.
 */
using System;

namespace Vallerix.Cmm.Server.Interface.Properties.CNC.Buffer.Move
{
	public class Move : Property
	{		
		private int size;

		public Move()
		{
		}
		
		public int Size {
			get { return size; }
		}
	}
}
