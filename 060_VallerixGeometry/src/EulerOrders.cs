namespace Vallerix.Geometry
{
	/// <summary>
	/// Enumeration of the 24 Euler rotation orders for intrinsic and extrinsic rotations.
	/// </summary>
	public enum EulerOrders
    {
		/// <summary>
		/// The low bit separates the two groups: every "s" order is even and every "r" order is
		/// odd. Each odd value n+1 names the reverse sequence of even value n, for example XZYs 4
		/// and YZXr 5.
		/// </summary>
		XYZs = 0,
		XYXs = 2,
		XZYs = 4,
		XZXs = 6,
		YZXs = 8,
		YZYs = 10,
		YXZs = 12,
		YXYs = 14,
		ZXYs = 16,
		ZXZs = 18,
		ZYXs = 20,
		ZYZs = 22,
		ZYXr = 1,
		XYXr = 3,
		YZXr = 5,
		XZXr = 7,
		XZYr = 9,
		YZYr = 11,
		ZXYr = 13,
		YXYr = 15,
		YXZr = 17,
		ZXZr = 19,
		XYZr = 21,
		ZYZr = 23
	}
}
