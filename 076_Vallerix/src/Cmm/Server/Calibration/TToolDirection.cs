using Vallerix.Math.Geometry;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
    public struct TScanOnCurveStrategy
    {                                                                                        
        public bool Closed;

		public TToolDirection UsedToolDirection; // 0: Unused; 1: use only primary axis (A); 2: use primary axis and secondary axis (A and B)
    }

    /// <summary>
    /// csNone is first and therefore the default value, 0.
    /// </summary>
    public enum TCalibrationState : int
    {
        csNone,
        csAvoidSteam
    }

	/// <summary>
	/// 0, 1 and 2 follow declaration order, and the comment on UsedToolDirection depends on that.
	/// Don't reorder or insert members.
	/// </summary>
	public enum TToolDirection : int
	{
		tdUnused,
		tdOnlyPrimary,
		tdBoth
	}
}
