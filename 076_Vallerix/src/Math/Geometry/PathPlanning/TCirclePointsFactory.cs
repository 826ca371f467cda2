/*
 * Generates a path of theoretical probe points around a circle. CalculatePoints works in a local
 * frame at the origin. It sets touch and move distances from the circle radius, tip radius and
 * clearance, and lets the inherited MoveAround generate the points. It then maps them into the
 * circle's frame and, for inside probing, reverses every direction. Generate is the entry point:
 * it builds a factory, sets PathKind and runs it.
 */
using Vallerix.Collections;

namespace Vallerix.Math.Geometry.PathPlanning
{
	public class TCirclePointsFactory : TCircularPointsFactory
	{
		private TGeometricCircle FCircle;
		private TCircleGeneratorMode FModality;
		
		public TGeometricCircle Circle {
			get { return FCircle; }
			set { FCircle = value; }
		}
		
		public TCircleGeneratorMode Modality {
			get { return FModality; }
			set { FModality = value; }
		}
		
		/// <summary>
		/// The frame's third axis is the circle normal; the other two are derived from the
		/// secondary direction and that normal. The translation is taken from the Circle property
		/// rather than the circle argument; CalculatePoints passes Circle, so the two agree.
		/// </summary>
		private TRotoTranslation CalculateReferenceSystem(TGeometricCircle circle, TDirection secondaryDirection)
		{
			TRotoTranslation ret = new TRotoTranslation();
			TDirection primaryDirection = circle.Normal;
			TDirection tDir = TDirection.Projection(secondaryDirection, primaryDirection);
			TDirection bDir = TDirection.External(primaryDirection, tDir);
			ret.Rotation = new TRotation(tDir, bDir, primaryDirection);
			ret.Translation = ret.Rotation.Rotate(Circle.Center);

			return ret;
		}
		
		public TCirclePointsFactory(TGeometricCircle circle, TCircleGeneratorMode modality, TCalibrationTool tool)
		{
			FCircle = circle;
			FModality = modality;
			Tool = tool;
		}
		
		protected TTheoreticalPointArray CalculatePoints()
		{
			TTheoreticalPointArray ret;
			TTheoreticalPointList points = new TTheoreticalPointList();
			TDirection dir = Modality.StartDirection;
			TRotoTranslation rt = CalculateReferenceSystem(Circle, dir);
			
			CircularSetting = Modality.CircularSetting;
			
			// For example, diameter 20, tip radius 2 and clearance 5 give touch 12 and move 17
			// outside, and touch 8 and move 3 inside. moveDistance is computed from touchDistance,
			// so the two assignments must stay in this order.
			if(Modality.CircularSetting.TouchSide == TTouchSide.tsOutside){
				this.touchDistance = (Circle.Diameter / 2.0 + Tool.TipRadius);
				this.moveDistance = touchDistance + Modality.ClearanceDistance;
			}else{
				this.touchDistance = (Circle.Diameter / 2.0 - Tool.TipRadius);
				this.moveDistance = touchDistance - Modality.ClearanceDistance;
			}
			
			points.AddRange(MoveAround(SpaceUtils.OriginLocation, this.FixedPrimary,
			                           this.FixedSecondary, Modality.EndDirection, Modality.NumberPoint,
			                           Modality.CircularSetting.Angle, Modality.CircularSetting.MovingWay
			                           == TMovingWay.mwCounterClockWise, 0.0));

			// trasferisce nel la ref.sys del cerchio
			points.ChangeReferenceSystem(rt, SpaceUtils.absRotoTranslation);
			// se invertire il percorso delle punte
			if(Modality.CircularSetting.TouchSide == TTouchSide.tsInside){

				// For inside probing every direction, the last included, is negated after the
				// change of reference system; locations are left as they are.
				for (int i = 0; i < points.Count; i++) {
					TTheoreticalPoint tp = points[i];
					tp.Direction = -tp.Direction;
					points[i] = tp;
				}
			}
			
			// The list is copied into a new array and then cleared, so only the returned array
			// holds the points.
			ret = new TTheoreticalPointArray();
			ret.AddRange(points);
			points.Clear();
			
			return ret;
		}
		
		public static TTheoreticalPointArray Generate(TGeometricCircle circle, TCircleGeneratorMode modality, TCalibrationTool tool, TPathKind pathKind = TPathKind.pkComplete)
		{
			return new TCirclePointsFactory(circle, modality, tool) { PathKind = pathKind }.CalculatePoints();
		}
	}
}
