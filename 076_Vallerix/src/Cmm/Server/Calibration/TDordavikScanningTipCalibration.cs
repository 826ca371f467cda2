/*
 * Fits a calibrated sphere to scanning-probe points with the help of three delegates supplied at
 * construction. Execute checks that the delegates are set and copies the points from FPoints into
 * the delegates' point format. It then calls init with the application base directory, computes
 * the matrix from the points, reads back nine values and stores them as a 3x3 block of the
 * polynomial coefficients. The same points are then shifted along their probing directions by that
 * matrix, averaged per PointID and fitted with a sphere. Each step runs only while the previous
 * return code is 0, and that code is what Execute returns.
 */
using System;
using Vallerix.Math.Geometry;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
	public class TDordavikScanningTipCalibration : TScanningTipCalibration
	{
		/// <summary>
		/// While false, Execute calls o_Init before asking for the matrix.
		/// </summary>
		private bool m_IsInitialized;
		/// <summary>
		/// Execute calls these three delegates in the order init, calculate, get, and returns -1
		/// before doing any work if any of them is null.
		/// </summary>
		protected d_Q1_Init					o_Init;
		protected d_Q1_CalculateMatrix		o_CalculateMatrix;
		protected d_Q1_GetMatrix			o_GetMatrix;
		
		/// <summary>
		/// The delegates are stored without checking; null checks happen in Execute.
		/// </summary>
		public TDordavikScanningTipCalibration(d_Q1_Init o_Q1_Init,d_Q1_CalculateMatrix o_Q1_CalculateMatrix,d_Q1_GetMatrix o_Q1_GetMatrix)
		{
			this.o_Init = o_Q1_Init;
			this.o_CalculateMatrix = o_Q1_CalculateMatrix;
			this.o_GetMatrix = o_Q1_GetMatrix;

		}
		
		public override int Execute(ref TScanningTipCalibrationResult result)
		{
			int iRet = 0;
			

			// Returning here leaves result untouched.
			if( o_Init==null | o_CalculateMatrix==null | o_GetMatrix==null )
			{
				Calibration.trace(true,"TDordavikScanningTipCalibration.Execute","Problem with event setup");				
				iRet = -1;
				return iRet;
			}
			// Receives the nine matrix values from o_GetMatrix, laid out as
			// ConvertSafeArrayToCoefficients3x3 expects.
			double[] matrix = new double[9];

			// Sized exactly to FPoints.Count, because ConvertPoints writes one entry per input
			// point.
			Q1TraxProbedPoint[] points = new Q1TraxProbedPoint[ this.FPoints.Count ];
			uint noOfPoints = ConvertPoints( this.FPoints, ref points);

			if( m_IsInitialized==false ){
				// Init gets the application base directory path, which the trace line reports as
				// LICPATH.
				iRet = o_Init(AppDomain.CurrentDomain.BaseDirectory);
				Calibration.trace(true,"TDordavikScanningTipCalibration.Execute","DordavikTraxWRP.Init RET=" + iRet + " LICPATH=" +AppDomain.CurrentDomain.BaseDirectory );
			}
			
			// With no points the calculation is skipped but iRet stays 0, so GetMatrix still runs
			// and its values are used.
			if( iRet==0 & noOfPoints>0 )
			{
				iRet = o_CalculateMatrix(points,noOfPoints);
				Calibration.trace(true,"TDordavikScanningTipCalibration.Execute","DordavikTraxWRP.CalculateMatrix RET=" + iRet );
			}

			if( iRet==0 )
			{
				iRet = o_GetMatrix(ref matrix);
				Calibration.trace(true,"TDordavikScanningTipCalibration.Execute","DordavikTraxWRP.GetMatrix RET=" + iRet );
			}

			if( iRet==0 )
			{
				result.PolynomialCoefficients = ConvertSafeArrayToCoefficients3x3( matrix );
			}
			
			if( iRet==0 ) {
				// The sphere is built from the original FPoints, compensated by the matrix just
				// read, with per-PointID averaging turned on.
				result.Sphere =  this.CalculateCompensatedSphere(this.FPoints,result.PolynomialCoefficients, true);
			}
				
			return iRet;
		}


		/// <summary>
		/// Each point is moved by its direction times the matrix. With averagePoint false, the
		/// sphere is fitted to all the moved points. Otherwise, consecutive points that share a
		/// PointID are averaged, and the sphere is fitted to those averages.
		/// </summary>
		public TGeometricSphereResult CalculateCompensatedSphere(TMeasuredPointArray scanningPoints, tPolynomialCoefficients compensationMatrix, bool averagePoint) 
		{
			TGeometricSphereResult sphereResult = new TGeometricSphereResult();

			TMeasuredPointArray normalPoints = new TMeasuredPointArray();
			
			double a;
			double b;
			double c;
			
			for(int i = 0 ; i < scanningPoints.Count ; i++ )
			{
				// a, b and c are minus the direction times rows 1 to 3 of the matrix; for example,
				// direction (0,0,1) with coefficient [3,2] = 0.0001 gives c = -0.0001, so z grows
				// by 0.0001.
				a = scanningPoints[i].Direction.i * -(compensationMatrix[1,0]) + scanningPoints[i].Direction.j * -(compensationMatrix[2,0]) + scanningPoints[i].Direction.k * -(compensationMatrix[3,0]);
				b = scanningPoints[i].Direction.i * -(compensationMatrix[1,1]) + scanningPoints[i].Direction.j * -(compensationMatrix[2,1]) + scanningPoints[i].Direction.k * -(compensationMatrix[3,1]);
				c = scanningPoints[i].Direction.i * -(compensationMatrix[1,2]) + scanningPoints[i].Direction.j * -(compensationMatrix[2,2]) + scanningPoints[i].Direction.k * -(compensationMatrix[3,2]);
			
				TMeasuredPoint normPoint = new TMeasuredPoint();

				normPoint.Location.x = scanningPoints[i].Location.x - a;
				normPoint.Location.y = scanningPoints[i].Location.y - b;
				normPoint.Location.z = scanningPoints[i].Location.z - c;
				normPoint.Direction.i = scanningPoints[i].Direction.i;
				normPoint.Direction.j = scanningPoints[i].Direction.j;
				normPoint.Direction.k = scanningPoints[i].Direction.k;
				normPoint.PointID = scanningPoints[i].PointID;

				normalPoints.Add(normPoint);
				
			}  
			
			// This fit is returned only when averagePoint is false; otherwise it is replaced by
			// the fit on averaged points.
			sphereResult = Geometrics.CalculateSphere(normalPoints);

			if(averagePoint == false) return sphereResult;
			
			TMeasuredPointArray newPoints = new TMeasuredPointArray();

			TMeasuredPoint newPoint = new TMeasuredPoint();

			// Grouping relies on points with equal PointID being adjacent; a repeated ID that is
			// not adjacent starts a separate group.
			int pointID = 0;
			int count = 0;

			for(int i = 0 ; i < normalPoints.Count ; i++ )
			{

				// On an ID change, the running sums are divided by count and stored. At the first
				// point count is 0, so nothing is stored. For example, IDs 0,0,1 close a two-point
				// group for ID 0 when ID 1 appears.
				if(normalPoints[i].PointID != pointID)
				{

					// divid by count

					newPoint.PointID = pointID;
					newPoint.Location.x = newPoint.Location.x / (double)count;
					newPoint.Location.y = newPoint.Location.y / (double)count;
					newPoint.Location.z = newPoint.Location.z / (double)count;
					newPoint.Direction.i = newPoint.Direction.i / (double)count;
					newPoint.Direction.j = newPoint.Direction.j / (double)count;
					newPoint.Direction.k = newPoint.Direction.k / (double)count;

					if(count > 0)newPoints.Add(newPoint);
					count = 0;

					// reset (plus [0], [0] is the next point)
					newPoint.Location.x = 0;
					newPoint.Location.y = 0;
					newPoint.Location.z = 0;
					newPoint.Direction.i = 0;
					newPoint.Direction.j = 0;
					newPoint.Direction.k = 0;
					pointID = normalPoints[i].PointID;
				}
				
				
				newPoint.Location.x = newPoint.Location.x + normalPoints[i].Location.x;
				newPoint.Location.y = newPoint.Location.y + normalPoints[i].Location.y;
				newPoint.Location.z = newPoint.Location.z + normalPoints[i].Location.z;
				newPoint.Direction.i = newPoint.Direction.i + normalPoints[i].Direction.i;
				newPoint.Direction.j = newPoint.Direction.j + normalPoints[i].Direction.j;
				newPoint.Direction.k = newPoint.Direction.k + normalPoints[i].Direction.k;

				count++;
			}

			// The last group is closed after the loop; if normalPoints is empty, count is 0 and
			// the divisions give NaN values.
			newPoint.PointID = pointID;
			
			newPoint.Location.x = newPoint.Location.x / (double)count;
			newPoint.Location.y = newPoint.Location.y / (double)count;
			newPoint.Location.z = newPoint.Location.z / (double)count;
			newPoint.Direction.i = newPoint.Direction.i / (double)count;
			newPoint.Direction.j = newPoint.Direction.j / (double)count;
			newPoint.Direction.k = newPoint.Direction.k / (double)count;
			
			newPoints.Add(newPoint);

			
			pointID = 0;
			count = 0;
			
			// Sums, per group, the squared distance of each point from its group average, indexing
			// newPoints by PointID.
			double errsetot = 0;

			for(int i = 0 ; i < normalPoints.Count ; i++ )
			{

				if(normalPoints[i].PointID != pointID)
				{
					double calcUncertainty = SpaceUtils.sqrt(errsetot/ (double)(count-1)); 
					count = 0;
					errsetot = 0d;
					pointID = normalPoints[i].PointID;

					// The loop stops once a PointID has no matching averaged point.
					if(pointID >= newPoints.Count) break;

				}

				errsetot = errsetot + 
					( normalPoints[i].Location.x - newPoints[pointID].Location.x) * (normalPoints[i].Location.x - newPoints[pointID].Location.x) + 
					( normalPoints[i].Location.y - newPoints[pointID].Location.y) * (normalPoints[i].Location.y - newPoints[pointID].Location.y) + 
					( normalPoints[i].Location.z - newPoints[pointID].Location.z) * (normalPoints[i].Location.z - newPoints[pointID].Location.z) ;

				count++;
			}
			
		
			double calcUncertaintyxxxx = SpaceUtils.sqrt(errsetot/ (double)(count-1));
			
			// The returned sphere is fitted to the averaged points only.
			sphereResult = Geometrics.CalculateSphere(newPoints);
			
			normalPoints.Clear();

			return sphereResult;
		}
	
	

		/// <summary>
		/// Copies location into _x, _y, _z and direction into _u, _v, _w; outpts must hold at least
		/// inpts.Count entries. Returns the number copied.
		/// </summary>
		private uint ConvertPoints(TMeasuredPointArray inpts,ref Q1TraxProbedPoint [] outpts) 
		{
			Q1TraxProbedPoint point;
			uint retVal = 0;

			for(int i = 0; i < inpts.Count; i++) 
			{	
				point._x = inpts[i].Location.x;
				point._y = inpts[i].Location.y;
				point._z = inpts[i].Location.z;
				point._u = inpts[i].Direction.i;
				point._v = inpts[i].Direction.j;
				point._w = inpts[i].Direction.k;

				outpts[i] = point;				
				retVal++;
			}
			return retVal;
		}

		/// <summary>
		/// Maps the data row by row: data[0..2] go to row 1, data[3..5] to row 2 and data[6..8] to
		/// row 3, each in columns 0 to 2. The data must have at least nine entries. The loop first
		/// zeroes columns 0 and 1 of rows 0 to 18.
		/// </summary>
		private static tPolynomialCoefficients ConvertSafeArrayToCoefficients3x3(double[] data)
		{
			tPolynomialCoefficients coeff = new tPolynomialCoefficients();
			for (int i = 0; i < 19; i++)
				for (int j = 0; j < 2; j++)
					coeff[i,j] = 0;

			coeff[1,0] = data[0];
			coeff[1,1] = data[1];
			coeff[1,2] = data[2];
			coeff[2,0] = data[3];
			coeff[2,1] = data[4];
			coeff[2,2] = data[5];
			coeff[3,0] = data[6];
			coeff[3,1] = data[7];
			coeff[3,2] = data[8];

			return coeff;
		}
	}
}
