/*
 * Pairs line-scan points with probe points, each list with its own count field; the counts are
 * kept apart from List.Count and start at zero.
 */
using System;
using System.Collections.Generic;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Devices
{
    public struct LASER_DATA
    {
        //
        //The memory should be allocated and reused.
        //
        public static Int32 JUNK_SIZE = 65536;

        public Int32 laserPoints;
        public List<tLineScanPoint> laserData;

        public Int32 cmmPoints;
        public List<tProbePoint> cmmData;


        public static LASER_DATA Empty()
        {
            LASER_DATA ld = new LASER_DATA();

            ld.laserPoints = 0;
            ld.laserData   = new List<tLineScanPoint>(JUNK_SIZE);
            ld.cmmPoints   = 0;
            ld.cmmData     = new List<tProbePoint>();
            
            return ld;
        }
    }
}
