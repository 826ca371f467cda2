/*
 * Builds probing paths on a sphere. CalculatePoints works in a local frame at the origin whose
 * axis is the upper-point direction. It optionally adds the pole point, then, for each latitude
 * section, a circular clearance move from the previous point and a ring of points from the
 * inherited MoveAround. It can add a final clearance toward the end direction and finally maps
 * everything into the sphere's frame. PathKind decides whether touch points, clearance moves or
 * both are produced. GenerateShortestPath reuses the circle factory along the great circle between
 * two directions, and Investigate places four pre-touch points around a start location.
 */
using Vallerix.Collections;
using System.Collections.Generic;

namespace Vallerix.Math.Geometry.PathPlanning
{
	/// <summary>
	/// Clearance and circular settings used by GenerateShortestPath; Empty gives zero clearance and
	/// an empty circular setting.
	/// </summary>
	public struct TShortestPath {
		public double ClearanceDistance;
		public TCircularSetting CircularSetting;
		
		public static TShortestPath Empty()
		{
			return new TShortestPath {ClearanceDistance = 0.0, 
				CircularSetting = TCircularSetting.Empty()};
		}
	}
	
	/// <summary>
	/// Empty sets a single section of four points between 0 and 90 degrees, with the upper point
	/// taken and every direction empty.
	/// </summary>
	internal struct TSphereGeneratorMode
	{
		public TDirection StartDirection;
		public TAngleLimit Limit;
		public int Sections;
		public int PointForSection;
		public bool TakeUpperPoint;
		public TDirection UpperPointDirection;
		public double ClearanceDistance;
		public TCircularSetting CircularSetting;
		public TDirection EndDirection;
		
		
		public static TSphereGeneratorMode Empty() {
			return new TSphereGeneratorMode()
			{
				StartDirection = TDirection.Empty(),
				EndDirection = TDirection.Empty(),
				Limit = { LowerDegree = 00, UpperDegree = 90 },
				Sections = 1,
				PointForSection = 4,
				TakeUpperPoint = true,
				UpperPointDirection = TDirection.Empty(),
				ClearanceDistance = 0.0,
				CircularSetting = TCircularSetting.Empty()
			};
		}
	}
	
	internal class TSpherePointsFactory : TCircularPointsFactory
	{
		private TGeometricSphere FSphere;
		private TSphereGeneratorMode FModality;
		
		public TSpherePointsFactory(TGeometricSphere sphere, TSphereGeneratorMode modality, TCalibrationTool tool)
		{
			FSphere = sphere;
			FModality = modality;
			Tool = tool;
		}
		
		public TGeometricSphere Sphere {
			get { return FSphere; }
			set { FSphere = value; }
		}
		
		public TSphereGeneratorMode Modality {
			get { return FModality; }
			set { FModality = value; }
		}
		
		/// <summary>
		/// Same construction as in the circle factory, but the primary axis is passed in rather
		/// than taken from a normal.
		/// </summary>
		private TRotoTranslation CalculateReferenceSystem(TGeometricSphere sphere, TDirection primaryDirection, TDirection secondaryDirection)
		{
			TRotoTranslation ret = new TRotoTranslation();
			TDirection tDir = TDirection.Projection(secondaryDirection, primaryDirection);
			TDirection bDir = TDirection.External(primaryDirection, tDir);
			ret.Rotation = new TRotation(tDir, bDir, primaryDirection);
			ret.Translation = ret.Rotation.Rotate(sphere.Center);

			return ret;
		}
		
		/// <summary>
		/// Relies on Tool from the constructor and on PathKind, which Generate sets before calling.
		/// </summary>
		public TTheoreticalPointArray CalculatePoints()
		{
			TTheoreticalPointArray ret;
			TTheoreticalPointList points = new TTheoreticalPointList();
			// For inside probing the frame is rebuilt from the negated upper and start directions,
			// so the local frame is turned the other way.
			TRotoTranslation rt = CalculateReferenceSystem(Sphere, Modality.UpperPointDirection,
			                                               Modality.StartDirection);

			if(Modality.CircularSetting.TouchSide == TTouchSide.tsInside){
				rt = CalculateReferenceSystem(Sphere, -Modality.UpperPointDirection,
				                                               -Modality.StartDirection);
			}


			CircularSetting = Modality.CircularSetting;
			
			// Outside, touchDistance drops by half the clearance after moveDistance has been set.
			// Diameter 25, tip 1 and clearance 4 give touch 13.5, move 17.5, then touch 11.5.
			// Inside there is no reduction: touch 11.5, move 7.5.
			if(Modality.CircularSetting.TouchSide == TTouchSide.tsOutside){
				this.touchDistance = (Sphere.Diameter / 2.0 + Tool.TipRadius);
				this.moveDistance = touchDistance + Modality.ClearanceDistance;
				this.touchDistance -= (0.5*Modality.ClearanceDistance);
			}else{
				this.touchDistance = (Sphere.Diameter / 2.0 - Tool.TipRadius);
				this.moveDistance = touchDistance - Modality.ClearanceDistance;
			}
			
			// The pole point lies on FixedPrimary. It is a pre-touch point at touch distance when
			// measures are produced, and a plain position at move distance for pkOnlyClearance.
			if(Modality.TakeUpperPoint)
			{
				switch(this.PathKind)
				{
					case TPathKind.pkComplete:
					case TPathKind.pkOnlyMeasures:
						points.Add (new TTheoreticalPoint(TPointKind.pkPreTouch,
						                                  SpaceUtils.OriginLocation.Move(this.FixedPrimary, this.touchDistance), -this.FixedPrimary));
						break;
					case TPathKind.pkOnlyClearance:
						points.Add (new TTheoreticalPoint(TPointKind.pkPos,
						                                  SpaceUtils.OriginLocation.Move(this.FixedPrimary, this.moveDistance), -this.FixedPrimary));
						break;
				}
			}
			
			// Section i is reached by rotating FixedPrimary by ang + tDeg × i, so the last section
			// sits at 90 - LowerDegree. Limits 0..90 with 3 sections give ang 0, tDeg 30 and
			// rotations 30, 60, 90; limits 30..90 with 2 sections give 30 and 60.
			double ang = (90.0 - Modality.Limit.UpperDegree);
			double tDeg = (Modality.Limit.UpperDegree - Modality.Limit.LowerDegree) / Modality.Sections;
			TDirection secondary = this.FixedSecondary;
			bool cccw = (Modality.CircularSetting.MovingWay == TMovingWay.mwCounterClockWise);

			// For inside probing the turning sense is taken from the opposite setting: clockwise
			// yields counter-clockwise in MoveAround.
			if(Modality.CircularSetting.TouchSide == TTouchSide.tsInside){
				cccw = (Modality.CircularSetting.MovingWay == TMovingWay.mwClockWise);
			}
			
			double maximumChordal;
			// A zero MaxChordalError makes the limit a fraction of the move radius, given by the
			// inherited MaxCordalPerc.
			if(Modality.CircularSetting.MaxChordalError == 0.0)
			{
				maximumChordal = moveDistance * MaxCordalPerc;
			}else
			{
				maximumChordal = Modality.CircularSetting.MaxChordalError;
			}
			
			for(int i=1; i <= Modality.Sections; i++)
			{
				// The rotation axis is FixedPrimary crossed with secondary, which after the first
				// section is the reversed direction of the last point, so each section is turned
				// from where the previous ring ended.
				TRotation r = new TRotation(FixedPrimary.External(secondary), ang+(tDeg*i));
				TDirection dir = r.Rotate(FixedPrimary);

				switch(PathKind)
				{
					case TPathKind.pkComplete:
					case TPathKind.pkOnlyClearance:
						// A clearance from the last point to the next section start is added only
						// when a point already exists and the path kind includes clearance;
						// pkOnlyMeasures skips it.
						if(points.Count > 0)
						{
							TClearenceStep step1  = CircularClearanceStep(SpaceUtils.OriginLocation, -points.Last.Direction, dir,
							                                              moveDistance, maximumChordal, false, 0.0);
							points.AddRange(CircularClearance(SpaceUtils.OriginLocation, -points.Last.Direction, step1, false, 0.0));
						}
						break;
					default:
						break;
				}
				
				points.AddRange(MoveAround(SpaceUtils.OriginLocation, FixedPrimary, dir, Modality.PointForSection,
				                           Modality.CircularSetting.Angle, cccw, 0.0));
				
				secondary = -points.Last.Direction;
				// With a partial arc the sense alternates from one section to the next; a full 360
				// ring keeps the same sense.
				if(Modality.CircularSetting.Angle != 360.0)
				{
					cccw = !cccw;
				}
			}

			// Only when an end direction is set, a final clearance runs from the last point toward
			// that direction after it has been passed through rt.Apply; pkOnlyMeasures adds
			// nothing here.
			if(!Modality.EndDirection.IsEmpty())
			{
				// genera clearance alla posizione finale
				switch(PathKind)
				{
					case TPathKind.pkComplete:
					case TPathKind.pkOnlyClearance:
						TClearenceStep step2  = CircularClearanceStep(SpaceUtils.OriginLocation, -points.Last.Direction,
						                                              rt.Apply(Modality.EndDirection),moveDistance,
						                                              maximumChordal, true, 0.0);
						points.AddRange(CircularClearance(SpaceUtils.OriginLocation, -points.Last.Direction, step2, false, 0.0));
						break;
					default:
						break;

				}
			}
			
			// trasferisce nel la sistema di rif del cerchio
			points.ChangeReferenceSystem(rt, SpaceUtils.absRotoTranslation);
			// se invertire il percorso delle punte
			if(Modality.CircularSetting.TouchSide == TTouchSide.tsInside){

				// Every point, the last included, has its direction inverted.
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
		
		public static TTheoreticalPointArray Generate(TGeometricSphere sphere, TSphereGeneratorMode modality, TCalibrationTool tool, TPathKind pathKind = TPathKind.pkComplete)
		{
			return new TSpherePointsFactory(sphere, modality, tool) { PathKind = pathKind }.CalculatePoints();
		}
		
		/// <summary>
		/// Uses the great circle through the sphere centre spanned by the start and end directions.
		/// Parallel or empty directions leave an empty normal, and the method returns an empty
		/// array. The arc angle is the absolute angle between the two directions, run
		/// counter-clockwise with four points and clearance moves only.
		/// </summary>
		public static TTheoreticalPointArray GenerateShortestPath(TGeometricSphere sphere, TDirection startDirection, TDirection endDirection,
		                                                          TShortestPath modality, TCalibrationTool tool)
		{
			TGeometricCircle circle = new TGeometricCircle();
			circle.Center = sphere.Center;
			circle.Normal = startDirection.External(endDirection);
			circle.Radius = sphere.Radius;
			if(circle.Normal.IsEmpty())
			{
				return new TTheoreticalPointArray();
			}
			double ang = SpaceUtils.abs(SpaceUtils.ExtractAngle(startDirection, endDirection));
			TCircleGeneratorMode mode = TCircleGeneratorMode.Empty();
			mode.StartDirection = startDirection;
			mode.NumberPoint = 4;
			mode.ClearanceDistance = modality.ClearanceDistance;
			mode.CircularSetting = modality.CircularSetting;
			mode.CircularSetting.Angle = ang;
			mode.CircularSetting.MovingWay = TMovingWay.mwCounterClockWise;

			return TCirclePointsFactory.Generate(circle, mode, tool, TPathKind.pkOnlyClearance);
		}
		
		/// <summary>
		/// Returns four pre-touch points that all share modality.Direction. The first is the start
		/// location; the other three lie at SideDistance from it along a normal of that direction,
		/// which the rotation of 120 about Direction turns between them. SideDistance 5, for
		/// example, puts three points 5 from the start around that axis.
		/// </summary>
		public static TTheoreticalPointArray Investigate(TLocation startLocation, TSphereInvestigateMode modality, TCalibrationTool tool)
		{
			TTheoreticalPointArray points = new TTheoreticalPointArray();
			points.Add(new TTheoreticalPoint(TPointKind.pkPreTouch, startLocation, modality.Direction));
			TRotation rot = new TRotation(modality.Direction, 120);
			TDirection tmp = modality.Direction.Normal();
			TLocation newLocation;
			newLocation = startLocation.Move(tmp, modality.SideDistance);
			points.Add(new TTheoreticalPoint(TPointKind.pkPreTouch, newLocation, modality.Direction));

			tmp = rot.Rotate(tmp);
			newLocation = startLocation.Move(tmp, modality.SideDistance);
			points.Add(new TTheoreticalPoint(TPointKind.pkPreTouch, newLocation, modality.Direction));
			tmp = rot.Rotate(tmp);
			newLocation = startLocation.Move(tmp, modality.SideDistance);
			points.Add(new TTheoreticalPoint(TPointKind.pkPreTouch, newLocation, modality.Direction));
			return points;
		}
	}
}
