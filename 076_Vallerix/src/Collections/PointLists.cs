using System;
using System.Collections.Generic;
using Vallerix.Math.Geometry;

namespace Vallerix.Collections
{
	/// <summary>
	/// Working list of measured points; ToArray hands them on as a TMeasuredPointArray.
	/// </summary>
	public class TMeasuredPointList : List<TMeasuredPoint>
	{
		public void Add(TLocation location, TDirection direction, double timeStamp = 0)
		{
			Add(new TMeasuredPoint { Location = location, Direction = direction, TimeStamp = timeStamp });
		}

		public void Add(TMeasuredPoint[] points)
		{
			AddRange(points);
		}

		public new TMeasuredPointArray ToArray()
		{
			TMeasuredPointArray rv = new TMeasuredPointArray();
			rv.AddRange(this);
			return rv;
		}
	}

	public class TPickedPointArray : List<TPickedPoint>
	{ }

	/// <summary>
	/// Working list of path points while a path is built in its own frame.
	/// </summary>
	public class TTheoreticalPointList : List<TTheoreticalPoint>
	{
		public TTheoreticalPoint Last
		{
			get { return this[Count - 1]; }
		}

		public void ChangeReferenceSystem(TRotoTranslation fromReference, TRotoTranslation toReference)
		{
			for (int i = 0; i < Count; i++)
			{
				TTheoreticalPoint p = this[i];
				p.Location = TRotoTranslation.Convert(p.Location, fromReference, toReference);
				p.Direction = TRotoTranslation.Convert(p.Direction, fromReference, toReference);
				this[i] = p;
			}
		}
	}
}
