/*
 * Defines byte-exact layouts for exchanging environment settings and real-time readings with the
 * native laser driver. Pack = 1 removes all padding, so field order and types fix every offset.
 */
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Diese Struktur entspricht genau der XD - Struktur.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct XD_ENVIRONMENT
    {
        /// <summary>
        /// A C# long is 64-bit, so this field takes bytes 0 to 7 and the floats start at offset 8.
        /// Its bits are edited by the API_XDLaser flag properties.
        /// </summary>
        public long ControlSwitch;
        public float Dead_Path_Distance;
        public float Man_AirTemperature;
        public float Man_MatTemperature;
        public float Man_MatTemperature_II;
        public float Man_MatTemperature_III;
        public float Man_AirPressure;
        public float Man_RelativeHumidity;
        public float MaterialCoefficient;
        /// <summary>
        /// Starts at offset 40, after eight 4-byte floats, which makes the struct 48 bytes long.
        /// </summary>
        public long SlidWindowSize;
    }

    /// <summary>
    /// Diese Struktur entspricht genau der Siemens - Struktur.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct XD_LASER_REALTIME_DATA
    {
        /// <summary>
        /// 27 floats, 108 bytes in all. GetData rounds this field into an XD_LASER_STATUS value and
        /// scales pLaserIntensity by 100.
        /// </summary>
        public float pLaserStatus;
        public float pLaserDistance;
        public float pAngleA;
        public float pAngleB;
        public float pRoll;
        public float pXXvalue;
        public float pYYvalue;
        public float pLaserIntensity;
        public float pAngleIntensity;
        public float pStraightIntensity;
        public float pAirTemperature;
        public float pAirPressure;
        public float pRelativeHumidity;
        public float pMaterialTemperature;
        public float pDistanceRange;
        public float pAngleARange;
        public float pAngleBRange;
        public float pXXvalueRange;
        public float pYYvalueRange;
        public float pRollRange;
        public float pLevelMeasurement;
        public float pLevelReference;
        public float pLevelMeasurementRange;
        public float pLevelReferenceRange;
        public float pMaterialTemperature_II;
        public float pMaterialTemperature_III;
        public float pWirelessBatteryVoltage;
    }

}
