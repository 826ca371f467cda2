/*
 * Target position components A, B, C, R, X, Y, Z and IJK, numbered 0 to 7.
 */
namespace Vallerix.Cmm.Server.Interface
{
	public enum targetPosType
	{
		A,
		B,
		C,
		R,
		X,
		Y,
		Z,
		IJK
	};
}
