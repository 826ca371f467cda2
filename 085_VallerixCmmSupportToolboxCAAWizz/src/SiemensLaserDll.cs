/*
 * Declares entry points into the native SiemensLaser.dll, together with option constants that are
 * each a distinct single bit and so can be combined with bitwise OR into one Int64. The methods
 * take no object handle; SL_CreateLaserObject and SL_DestructLaserObject return only a bool, so
 * any laser object they act on is held inside the native library between calls. Results come back
 * as bool, int or string, or through structs passed by reference.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public class SiemensLaserDll
    {
        /// <summary>
        /// Each value sets exactly one bit, from bit 0 here up to bit 28 for USE_MAN_MAT_III_INFO,
        /// so all fit within the low 32 bits of the Int64.
        /// </summary>
        public const Int64 USE_SENSOR_AIR_INFO = 0x00000001;
        public const Int64 USE_MAN_AIR_INFO = 0x00000002;
        public const Int64 USE_SENSOR_HUM_INFO = 0x00000004;
        public const Int64 USE_MAN_HUM_INFO = 0x00000008;
        public const Int64 USE_SENSOR_MAT_INFO = 0x00000010;
        public const Int64 USE_MAN_MAT_INFO = 0x00000020;
        public const Int64 VELOCITY_MODE_ON = 0x00000040;
        public const Int64 NORMAL_MODE_ON = 0x00000080;
        public const Int64 LINEAR_INCH = 0x00000100;
        public const Int64 LINEAR_METRIC = 0x00000200;
        public const Int64 ANGULAR_ARCSEC = 0x00000400;
        public const Int64 ANGULAR_METRIC = 0x00000800;
        public const Int64 ANGULAR_INCH = 0x00001000;
        public const Int64 STRAIGHT_INCH = 0x00002000;
        public const Int64 STRAIGHT_METRIC = 0x00004000;
        public const Int64 TEMP_FAHRENHEIT = 0x00008000;
        public const Int64 TEMP_CELSIUS = 0x00010000;
        public const Int64 AIR_PRESSURE_INCH = 0x00020000;
        public const Int64 AIR_PRESSURE_METRIC = 0x00040000;
        public const Int64 ENABLE_FILTER = 0x00080000;
        public const Int64 DISABLE_FILTER = 0x00100000;
        public const Int64 NOT_IN_USE_POLYGON = 0x00200000;
        public const Int64 IN_USE_POLYGON = 0x00400000;
        public const Int64 USE_SENSOR_AIRPRESS_INFO = 0x00800000;
        public const Int64 USE_MAN_AIRPRESS_INFO = 0x01000000;
        public const Int64 USE_SENSOR_MAT_II_INFO = 0x02000000;
        public const Int64 USE_MAN_MAT_II_INFO = 0x04000000;
        public const Int64 USE_SENSOR_MAT_III_INFO = 0x08000000;
        public const Int64 USE_MAN_MAT_III_INFO = 0x10000000;

        /// <summary>
        /// The DLL is found by the Windows DLL search at the first call, and a missing file throws
        /// DllNotFoundException at that point rather than when the class loads.
        /// </summary>
        public const string XD_LASER_DLL = @"SiemensLaser.dll";     // Siemens PLR interface

        // Methoden zum Anlegen und Löschen des Laser-Objektes
        [DllImport(XD_LASER_DLL)]
        public static extern bool SL_CreateLaserObject();
        [DllImport(XD_LASER_DLL)]
        public static extern bool SL_DestructLaserObject();

        // Methoden zum Zurücksetzen der Standarden (Hersteller)
        [DllImport(XD_LASER_DLL)]
        public static extern bool SL_ResetLaser();

        // Methoden zum Prüfen welche Sensoren laufen
        [DllImport(XD_LASER_DLL)]
        public static extern bool SL_GetDefaultSensorStatus(ref bool bMat2Active, ref bool bMat3Active, ref bool bHUmidityActive);

        // Aufruf zum aufsetzen der TCP/IP Kommunikation
        [DllImport(XD_LASER_DLL)]
        public static extern int SL_Initialize_TCP(string ipaddress);

        [DllImport(XD_LASER_DLL)]
        public static extern int SL_Initialize_SerialPort(bool bHighSpeed);

        // Task für die Klimaüberprüfung
        [DllImport(XD_LASER_DLL)]
        public static extern bool SL_TaskEnvironment(ref XD_ENVIRONMENT ev);

        // Konfigurationsmöglichkeit des Interferometers
        [DllImport(XD_LASER_DLL)]
        public static extern bool SL_Config(string strCNF);

        /// <summary>
        /// Also by reference, so the native call writes its data into the caller's struct.
        /// </summary>
        [DllImport(XD_LASER_DLL)]
        public static extern bool SL_MONgetData_1(ref XD_LASER_REALTIME_DATA processData);

        [DllImport(XD_LASER_DLL)]
        public static extern string SL_ErrorMsg(int errorIndex);

        [DllImport(XD_LASER_DLL)]
        public static extern string SL_GetModelNumber();

        [DllImport(XD_LASER_DLL)]
        public static extern string SL_GetSerialNumber();
    }
}
