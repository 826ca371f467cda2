/*
 * Wraps a fixed 3 by 3 array of doubles and exposes it through a two-index indexer.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public class TRotationMatrix
	{
		public double this[int a, int b]
		{
			get
			{
				return this._m[a, b];
			}
			set
			{
				this._m[a, b] = value;
			}
		}

		private double[,] _m = new double[3, 3];
	}
}
