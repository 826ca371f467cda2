/*
 * Describes an external library and matching delegates. Init takes a licence path, CalculateMatrix
 * takes probed points and their count, and GetMatrix fills a double array.
 */
namespace Vallerix.Cmm.Server.Calibration
{
	public struct Q1TraxProbedPoint  
	{
		public double _x;
		public double _y;
		public double _z;

		public double _u;
		public double _v;
		public double _w;
	}

    public delegate int d_Q1_Init(string licpath);
    public delegate int d_Q1_CalculateMatrix(Q1TraxProbedPoint[] mps, uint len);
    public delegate int d_Q1_GetMatrix(ref double[] p);

    public interface IQ1TraxDLL
    {
		int Init(string licpath);
		int CalculateMatrix(Q1TraxProbedPoint[] mps, uint len);
		int GetMatrix(ref double[] p);
    }

}
