/*
 * Sphere given by its center and diameter, with Radius derived as half the diameter. It can move
 * its center into another reference system, measure a point's offset from its surface, and make
 * its diameter larger or smaller by the size of a probe tip.
 */
using System;
using System.Text;

namespace Vallerix.Math.Geometry
{
    public struct TGeometricSphere
    {
        public TLocation Center;
        public double Diameter;

        double GetRadius()
        {
            return Diameter / 2;
        }

        void SetRadius(double value)
        {
            Diameter = value * 2;
        }

        public double Radius
        { 
            get { return GetRadius(); }
            set { SetRadius(value); }
     
        }
        
        /// <summary>
        /// Set reference for the sphere
        /// </summary>
        /// <param name="fromReference">actual reference</param>
        /// <param name="toReference">new reference</param>
        public TGeometricSphere ChangeReferenceSystem(TRotoTranslation fromReference, TRotoTranslation toReference)
        {
            return ChangeReferenceSystem(this, fromReference, toReference);
        }

        public TGeometricSphere ChangeReferenceSystem(TRotation fromReference, TRotation toReference)
        {
            return ChangeReferenceSystem(this, fromReference, toReference);
        }

        /// <summary>
        /// Returns the vector from the surface point on the ray from Center through location to
        /// location itself; its length is the distance from the surface. Example: radius 5 and a
        /// point 8 from the center give length 3.
        /// </summary>
        public TVector CalculateDistance(TLocation location)
        {
            TDirection dir = new TDirection(Center, location);
            TLocation pp = Center.Move(dir, Radius);
            return new TVector(pp, location);
        }

        /// <summary>
        /// Changes Diameter by one full tip diameter, larger for tsInside and smaller for any other
        /// side, and returns the result; as a struct method it changes the instance it is called on
        /// as well as returning a copy. Example: diameter 20 with tip radius 1 becomes 22 for
        /// tsInside and 18 otherwise. DeCompensateTip does the reverse.
        /// </summary>
        public TGeometricSphere CompensateTip(double tipRadius, TTouchSide side)
        {
            int a;
            if (side == TTouchSide.tsInside)
                a = 1;
            else
                a = -1;
            Diameter += (a * tipRadius * 2);
            return this;
        }

        public TGeometricSphere DeCompensateTip(double tipRadius, TTouchSide side)
        {
            int a;
            if (side == TTouchSide.tsInside)
                a = 1;
            else
                a = -1;
            Diameter -= (a * tipRadius * 2);
            return this;
        }

        /// <summary>
        /// Only the center is converted; the diameter stays as it is.
        /// </summary>
        public static TGeometricSphere ChangeReferenceSystem(TGeometricSphere sphere, TRotoTranslation fromReference, TRotoTranslation toReference)
        {
            TGeometricSphere rv = sphere;
            rv.Center = TRotoTranslation.Convert(sphere.Center, fromReference, toReference);
            return rv;
        }

        public static TGeometricSphere ChangeReferenceSystem(TGeometricSphere sphere, TRotation fromReference, TRotation toReference)
        {
            TGeometricSphere rv = sphere;
            rv.Center = TRotation.Convert(sphere.Center, fromReference, toReference);
            return rv;
        }
    }
}
