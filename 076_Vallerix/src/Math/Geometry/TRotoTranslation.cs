using System;

namespace Vallerix.Math.Geometry
{
	/// <summary>
	/// Frame given by a rotation and the translation in rotated values: local = Rotation·p - Translation.
	/// </summary>
	public struct TRotoTranslation
	{
		public TRotation Rotation;
		public TLocation Translation;

		/// <summary>
		/// An absolute direction in this frame.
		/// </summary>
		public TDirection Apply(TDirection d)
		{
			return Rotation.Rotate(d);
		}

		public static TLocation Convert(TLocation l, TRotoTranslation from, TRotoTranslation to)
		{
			TLocation abs = from.Rotation.Transpose().Rotate(new TLocation(l.x + from.Translation.x, l.y + from.Translation.y, l.z + from.Translation.z));
			TLocation r = to.Rotation.Rotate(abs);
			return new TLocation(r.x - to.Translation.x, r.y - to.Translation.y, r.z - to.Translation.z);
		}

		public static TDirection Convert(TDirection d, TRotoTranslation from, TRotoTranslation to)
		{
			return TRotation.Convert(d, from.Rotation, to.Rotation);
		}
	}
}
