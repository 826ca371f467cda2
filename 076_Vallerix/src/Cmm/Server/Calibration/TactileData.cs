/*
 * Holds one batch of tactile probe points with its tag and completion flag, as queued for
 * ICalibrationOnSphere.
 */
using Vallerix.Math.Geometry;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Calibration
{
	public struct TactileData  
	{
		public int tag;
		public tProbePoint[] cmmPoints;
		public bool measComplete;
	}
}
