/*
 * Produces probing angles on a hemisphere and turns one angle pair into a probe position and
 * normal. GenerateSpherePoints returns either a fixed list of theta/phi pairs or a denser grid,
 * depending on the mode, and an unrecognised mode gives an empty list. RotatePoint does not use
 * that list directly: it takes one theta/phi pair with two rotation axes and computes where the
 * tool must be placed around the sphere centre, returning the rotated probing direction.
 */
using System;
using System.Collections.Generic;
using Vallerix.Collections;

namespace Vallerix.Math.Geometry.PathPlanning
{
    public class SphericalCoordinatePointFactory
    {
        public static List<SphericalCoordinateLocation> GenerateSpherePoints(SphericalCoordinatePointGenerationMode mode)
        {
            List<SphericalCoordinateLocation> sphericalCoordinatePoints = new List<SphericalCoordinateLocation>();

            switch (mode)
            {
                // 25 fixed pairs: the pole (0, 0), then three theta values for each 45-degree step
                // of phi, 15, 60, 90 at multiples of 90 and 85, 60, 30 at the odd multiples of 45,
                // so 4 + 7 × 3 = 25.
                case SphericalCoordinatePointGenerationMode.Default:
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 0, phi = 0 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 15, phi = 0 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 60, phi = 0 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 90, phi = 0 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 85, phi = 45 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 60, phi = 45 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 30, phi = 45 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 15, phi = 90 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 60, phi = 90 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 90, phi = 90 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 85, phi = 135 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 60, phi = 135 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 30, phi = 135 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 15, phi = 180 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 60, phi = 180 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 90, phi = 180 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 85, phi = 225 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 60, phi = 225 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 30, phi = 225 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 15, phi = 270 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 60, phi = 270 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 90, phi = 270 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 85, phi = 315 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 60, phi = 315 });
                    sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = 30, phi = 315 }); break;

                // theta runs 0, 10, ..., 90 and the phi step widens with theta. theta 0 gives one
                // point (step 360), theta 10 gives 4 (step 90), theta 20 and 30 give 8 each (step
                // 45), and theta 40 to 90 give 24 each (step 15), 165 points in all.
                case SphericalCoordinatePointGenerationMode.Complete:
                    for (int theta = 0; theta <= 90; theta += 10)
                    {
                        int inc = 360;
                        // The thresholds are strict comparisons, so theta 10 keeps step 90 and
                        // theta 30 keeps step 45.
                        if (theta > 5)
                        {
                            inc = 90;
                        }
                        if (theta > 10)
                        {
                            inc = 45;
                        }
                        if (theta > 30)
                        {
                            inc = 15;
                        }

                        for (int phi = 0; phi < 360; phi += inc)
                        {
                            sphericalCoordinatePoints.Add(new SphericalCoordinateLocation { theta = theta, phi = phi });
                        }
                    }
                    break;
            }

            return sphericalCoordinatePoints;
        }

        /// <summary>
        /// The incoming value of point is ignored and overwritten. The position and the returned
        /// normal both get the theta rotation first and then the phi rotation, so they stay
        /// consistent; swapping the order would in general give a different result.
        /// </summary>
        public static TDirection RotatePoint(ref TLocation point, TLocation sphereCenter, TCalibrationTool tool, double thetaAngle, double phiAngle, TDirection thetaRotDirection, TDirection phiRotDirection, double move_radius)
        {
            TRotation rt_phi = new TRotation(phiRotDirection, phiAngle);
            TRotation rt_theta = new TRotation(thetaRotDirection, thetaAngle);

            // The start offset lies move_radius back along the tool's primary direction, e.g.
            // primary (0, 0, 1) and radius 10 give (0, 0, -10), before any rotation.
            point.x = -tool.PrimaryDirection.i * move_radius;
            point.y = -tool.PrimaryDirection.j * move_radius;
            point.z = -tool.PrimaryDirection.k * move_radius;

            //rotations:

            point = rt_theta.Rotate(point);
            point = rt_phi.Rotate(point);

            TDirection p_normal = rt_theta.Rotate(tool.PrimaryDirection);
            p_normal = rt_phi.Rotate(p_normal);

            // The rotated offset is added to the sphere centre minus the tool offset, so point =
            // centre - tool.Offset + rotated vector on each axis.
            point.x = sphereCenter.x - tool.Offset.x + point.x;
            point.y = sphereCenter.y - tool.Offset.y + point.y;
            point.z = sphereCenter.z - tool.Offset.z + point.z;

            return p_normal;
        }

    }
}
