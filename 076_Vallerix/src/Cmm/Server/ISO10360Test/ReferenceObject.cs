/*
 * Declares line and plane measuring entry points for a reference object in the ISO 10360 test.
 * Each public method, and the private three-point plane calculation, returns ISO10360_RC_OK
 * directly.
 */
using Vallerix.Math.Geometry;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    public class ReferenceObject
    {
        public ISO10360_RETURN_CODE MeasureLineManually()
        {
            return ISO10360_RETURN_CODE.ISO10360_RC_OK;
        }

        public ISO10360_RETURN_CODE MeasureLineAutomatically()
        {
            return ISO10360_RETURN_CODE.ISO10360_RC_OK;
        }

        public ISO10360_RETURN_CODE MeasurePlaneManually()
        {
            return ISO10360_RETURN_CODE.ISO10360_RC_OK;
        }

        public ISO10360_RETURN_CODE MeasurePlaneAutomatically()
        {
            return ISO10360_RETURN_CODE.ISO10360_RC_OK;
        }

        /// <summary>
        /// Takes three points and returns ISO10360_RC_OK.
        /// </summary>
        private ISO10360_RETURN_CODE CalculatePlane(Vector3d p1, Vector3d p2, Vector3d p3)
        {
            return ISO10360_RETURN_CODE.ISO10360_RC_OK;
        }
    }
}
