/*
 * S is 0 and R is 1, the same as the even/odd low bit of EulerOrders values.
 */
namespace Vallerix.Math.Geometry
{
	public enum RotationType
	{
		S = 0x0000,
		R = 0x0001
	}
}
