/*
 * Drives a network-connected laser interferometer through native driver calls and presents it as a
 * LaserInterferometer. The constructor checks for the driver file and loads the stored address.
 * Connect creates the native laser object, opens TCP, writes fixed defaults into EnvironmentValues
 * and sends them to the device. GetData polls real-time readings and from them sets the status,
 * status text, ReadyForMeasurement and LaserSignal. The ControlSwitch properties only edit bits of
 * the in-memory EnvironmentValues, so they have to be set after Connect, which overwrites them,
 * and they reach the device only when passed to SetEnvironment.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Laser interface for the Siemens laser.
    /// </summary>
    public class API_XDLaser : LaserInterferometer
    {

        /// <summary>
        /// The ip address used for the Siemens laser.
        /// </summary>
        public string IP;
        /// <summary>
        /// Name of the Siemens laser.
        /// </summary>
        public static string Name = "API XD Laser";
        /// <summary>
        /// Indicates wether the Siemens laser driver if available.
        /// </summary>
        public static bool Available = File.Exists("SiemensLaser.dll");

        /// <summary>
        /// Fixed tag that tells this driver apart from other LaserInterferometer implementations;
        /// it never changes per instance.
        /// </summary>
        public override LASER_DEVICE DeviceType
        {
            get { return LASER_DEVICE.API_XD_Laser; }
        }
        /// <summary>
        /// Reflects the file check made when this instance was constructed, not the static
        /// Available value. Both look for the DLL relative to the current working directory, but
        /// Available is computed only once, when the class is first used.
        /// </summary>
        public override bool IsDriverAvailable
        {
            get { return _IsDriverAvailable; }
        }
        private bool _IsDriverAvailable = false;
        /// <summary>
        /// Starts as UNKNOWN_LASERSTATUS and changes only when GetData succeeds, through
        /// StatusUpdated; Disconnect does not reset it.
        /// </summary>
        public XD_LASER_STATUS XD_Status
        {
            get;
            set;
        }

        /// <summary>
        /// Shows a blocking message box when the DLL is missing, so constructing this class without
        /// the driver interrupts the user. After that, Connect, Disconnect and the finalizer all
        /// return early.
        /// </summary>
        private void CheckDriverAvailability()
        {
            if (!File.Exists("SiemensLaser.dll"))
            {
                _IsDriverAvailable = false;
                MessageBox.Show("API XD Laser Driver is not installed!");
            }
            else
                _IsDriverAvailable = true;
        }
        /// <summary>
        /// The current environment values used for the Siemens laser.
        /// </summary>
        public XD_ENVIRONMENT EnvironmentValues = new XD_ENVIRONMENT();


        /// <summary>
        /// Constructor of the <see cref="API_XDLaser"/> class.
        /// </summary>
        public API_XDLaser()
        {
            CheckDriverAvailability();
            // IP only records the configured address; Connect uses its own argument instead and
            // copies it here on success.
            IP = ServiceSettings.Default.XDLaserIP;
            XD_Status = XD_LASER_STATUS.UNKNOWN_LASERSTATUS;
        }
        /// <summary>
        /// Destructor of the <see cref="API_XDLaser"/> class.
        /// </summary>
        ~API_XDLaser()
        {
            // The finalizer runs on the garbage collector's thread at an unspecified time. Without
            // the driver, Connect never created a native object, so there is nothing to destroy.
            if (!_IsDriverAvailable)
                return;
            Disconnect();
        }

        /// <summary>
        /// Creates a connection to the Siemens laser.
        /// </summary>
        /// <param name="ip_address">The ip address to use.</param>
        /// <returns>A boolean value that indicates wether the connection was successfully established.</returns>
        public bool Connect(ref string ip_address)
        {
            // Flow: create the native object, open TCP to ip_address, and treat the laser as
            // connected only on a zero return. Every failure path after this check shows a message
            // box and sets IsConnected to false.
            if (!_IsDriverAvailable)
                return false;
            int retContext;
            bool ret = false;
            ret = SiemensLaserDll.SL_CreateLaserObject();
            if (ret == true)
            {
                // Zero means success; any other value is an error code that SL_ErrorMsg turns into
                // text in the else branch.
                retContext = SiemensLaserDll.SL_Initialize_TCP(ip_address);
                if (retContext == 0)
                {
                    // These fixed manual values replace whatever EnvironmentValues held, including
                    // any settings made through the properties below before connecting.
                    EnvironmentValues.Man_RelativeHumidity = 50.0f;
                    EnvironmentValues.MaterialCoefficient = 10.5f;
                    EnvironmentValues.Man_AirTemperature = 68.0f;
                    EnvironmentValues.Man_AirPressure = 29.9f;
                    EnvironmentValues.Man_MatTemperature = 68.0f;
                    EnvironmentValues.Man_MatTemperature_II = 68.0f;
                    EnvironmentValues.Man_MatTemperature_III = 68.0f;
                    EnvironmentValues.Dead_Path_Distance = 0.0f;

                    // After the driver default is loaded, two fields are forced. OR 0x80 sets the
                    // off bit of VelocityMode. Setting 0x200000 and clearing 0x400000 puts the
                    // UsePolygon pair into its false state.
                    EnvironmentValues.ControlSwitch = 346649; //Default value:  346649 
                    EnvironmentValues.ControlSwitch = EnvironmentValues.ControlSwitch | 0x80;
                    EnvironmentValues.ControlSwitch = EnvironmentValues.ControlSwitch | 0x200000;
                    EnvironmentValues.ControlSwitch = EnvironmentValues.ControlSwitch &
                                                      ~(long)0x400000;

                    // Same field that the SlidWindowSize property reads and writes.
                    EnvironmentValues.SlidWindowSize = 50;

                    //******Set parameter*************************
                    SiemensLaserDll.SL_TaskEnvironment(ref EnvironmentValues);

                    // The result of sending the environment is not used; the connection counts as
                    // made once TCP init has returned zero.
                    IP = ip_address;
                    // Ready straight away; the first successful GetData lowers it if the status is
                    // OVER_SPEED, PATH_ERROR or WARM_UP.
                    IsConnected = true;
                    ReadyForMeasurement = true;
                }
                else
                {
                    string errMsg;
                    errMsg = SiemensLaserDll.SL_ErrorMsg(retContext);
                    MessageBox.Show("Failed to connect to XD Laser!\n\n" + errMsg, "Error");
                    // The laser object created above is destroyed here, so a failed TCP init
                    // leaves no native object behind.
                    SiemensLaserDll.SL_DestructLaserObject();
                    IsConnected = false;
                }
            }
            else
            {
                // No destroy call is needed on this path because creation itself failed.
                MessageBox.Show("Can not create laser object!");
                IsConnected = false;
            }
            // Returns IsConnected rather than ret, so the result is true only when both creation
            // and TCP init succeeded.
            return IsConnected;
        }
        /// <summary>
        /// Destructs the connection to the laser.
        /// </summary>
        public void Disconnect()
        {

            // Runs whenever the driver is present, even if Connect never succeeded. IsConnected is
            // cleared before the native call, so it reads false even if the destroy call throws.
            // Any exception from that call is discarded, so the finalizer path does not throw.
            if (!IsDriverAvailable)
                return;
            IsConnected = false;
            try
            {
                SiemensLaserDll.SL_DestructLaserObject();
            }
            catch (System.Exception)
            {

            }


        }
        /// <summary>
        /// Resets the Siemens laser.
        /// </summary>
        public void Reset()
        {
            // Forwarded to the driver only while connected; otherwise the call does nothing.
            if (!IsConnected)
                return;
            SiemensLaserDll.SL_ResetLaser();
        }
        public void ClearErrors()
        {
            if (!IsConnected)
                return;
        }
        public void Datum()
        {
            if (!IsConnected)
                return;
        }
        /// <summary>
        /// Gets current laser data.
        /// </summary>
        /// <returns>Wether the data could be parsed.</returns>
        public bool GetData(ref XD_LASER_REALTIME_DATA rtData)
        {
            // When not connected, returns false without calling the driver and leaves rtData
            // unchanged.
            if (!IsConnected)
                return false;
            bool ret = SiemensLaserDll.SL_MONgetData_1(ref rtData);
            if (ret)
            {
                // pLaserStatus arrives as a float and is rounded before the cast, so 2.0 and 1.8
                // both give PATH_ERROR. Math.Round rounds halves to even, so 2.5 also gives 2. A
                // value outside 0 to 5 still casts, to an unnamed enum value.
                StatusUpdated((XD_LASER_STATUS)System.Math.Round(rtData.pLaserStatus));
                // Intensity is scaled by 100 and truncated: 0.873 gives 87.3 and then LaserSignal
                // 87.
                LaserSignal = (int)(rtData.pLaserIntensity * 100.0f);
            }
            return ret;
        }
        private void StatusUpdated(XD_LASER_STATUS newVal)
        {
            // Runs on every successful GetData, so StatusString and ReadyForMeasurement are
            // recomputed on each poll rather than latched.
            XD_Status = newVal;
            StatusString = GetErrorString(newVal);
            // Only OVER_SPEED, PATH_ERROR and WARM_UP block measurement.
            // WIRELESS_COMUNICATION_ERROR, UNKNOWN_LASERSTATUS and any unnamed value leave
            // ReadyForMeasurement true.
            bool ready = true;
            if (newVal == XD_LASER_STATUS.OVER_SPEED)
                ready = false;
            if (newVal == XD_LASER_STATUS.PATH_ERROR)
                ready = false;
            if (newVal == XD_LASER_STATUS.WARM_UP)
                ready = false;
            ReadyForMeasurement = ready;
            TryAutoRecoverOnError(newVal);
        }
        public void TryAutoRecoverOnError(XD_LASER_STATUS newVal)
        {
            if (!IsDriverAvailable)
                return;
            if (!IsConnected)
                return;

        }
        /// <summary>
        /// Gets the error string for a given laser status value.
        /// </summary>
        /// <param name="code">The status value.</param>
        /// <returns>The error string for the given laser status value.</returns>
        public string GetErrorString(XD_LASER_STATUS code)
        {
            // LASER_NORMAL, UNKNOWN_LASERSTATUS and any unnamed value all map to an empty string,
            // so an empty StatusString does not by itself mean the laser is normal.
            if (code == XD_LASER_STATUS.LASER_NORMAL)
                return string.Empty;
            if (code == XD_LASER_STATUS.OVER_SPEED)
                return "Over speed error!";
            if (code == XD_LASER_STATUS.PATH_ERROR)
                return "Path error!";
            if (code == XD_LASER_STATUS.WIRELESS_COMUNICATION_ERROR)
                return "Wireless communication error!";
            if (code == XD_LASER_STATUS.WARM_UP)
                return "Warm up!";
            return string.Empty;
        }
        /// <summary>
        /// Gets the current averaging time.
        /// </summary>
        /// <returns>The current averaging time in ms.</returns>
        public double GetAveragingTime()
        {
            // Constant value; it does not query the device and does not depend on UseFilter or
            // SlidWindowSize.
            return 3000;
        }

        #region ControlSwitch
        /// <summary>
        /// Each setter sets the bit for the chosen state and clears the bit for the other state.
        /// The getter reads only the on bit. Changes reach
        /// the laser only through SetEnvironment.
        /// </summary>
        public bool UseAirTempSensor
        {
            set
            {
                if (value == true)
                {
                    // Example: with only 0x2 set, true gives (0x2 & ~0x2) | 0x1 = 0x1, and false
                    // then gives back 0x2. Every other bit of ControlSwitch is left as it was.
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x2) | 0x1;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x1) | 0x2;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x1) == 0 ? false : true;
            }
        }

        /// <summary>
        /// Uses the bit pair 0x800000 (on) and 0x1000000 (off). If neither bit has been set, the
        /// getter reports false.
        /// </summary>
        public bool UseAirPressureSensor
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x1000000) | 0x800000;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x800000) | 0x1000000;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x800000) == 0 ? false : true;
            }
        }
        public bool UseHumiditySensor
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x8) | 0x4;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x4) | 0x8;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x4) == 0 ? false : true;
            }
        }
        public bool UseMaterialSensor
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x20) | 0x10;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x10) | 0x20;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x10) == 0 ? false : true;
            }
        }
        public bool UseMaterialSensorII
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x4000000) | 0x2000000;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x2000000) | 0x4000000;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x2000000) == 0 ? false : true;
            }
        }
        public bool UseMaterialSensorIII
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x10000000) | 0x8000000;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x8000000) | 0x10000000;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x8000000) == 0 ? false : true;
            }
        }
        /// <summary>
        /// Connect ORs in 0x80, this property's off bit, without clearing 0x40. What the getter
        /// reads right after Connect therefore depends on whether the driver default already has
        /// 0x40 set.
        /// </summary>
        public bool VelocityMode
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x80) | 0x40;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x40) | 0x80;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x40) == 0 ? false : true;
            }
        }
        /// <summary>
        /// Units_* setters follow the same rule: false sets a separate bit and clears the
        /// true bit.
        /// </summary>
        public bool Units_Linear_Imperial
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x200) | 0x100;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x100) | 0x200;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x100) == 0 ? false : true;
            }
        }
        /// <summary>
        /// The true bit here is 0x1000 and the false bit is 0x800, which Units_Angular_ArcSec also
        /// uses as its false bit. Setting either property true clears 0x800, and setting either one
        /// false sets it.
        /// </summary>
        public bool Units_Angular_Imperial
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x800) | 0x1000;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x1000) | 0x800;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x1000) == 0 ? false : true;
            }
        }
        /// <summary>
        /// This setter never touches 0x1000 and the Units_Angular_Imperial setter never touches
        /// 0x400. Both getters can therefore read true at the same time.
        /// </summary>
        public bool Units_Angular_ArcSec
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x800) | 0x400;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x400) | 0x800;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x400) == 0 ? false : true;
            }
        }
        public bool Units_Straight_Imperial
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x4000) | 0x2000;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x2000) | 0x4000;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x2000) == 0 ? false : true;
            }
        }
        public bool Units_Temperature_Imperial
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x10000) | 0x8000;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x8000) | 0x10000;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x8000) == 0 ? false : true;
            }
        }
        public bool Units_AirPressure_Imperial
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x40000) | 0x20000;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x20000) | 0x40000;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x20000) == 0 ? false : true;
            }
        }
        public bool UseFilter
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x100000) | 0x80000;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x80000) | 0x100000;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x80000) == 0 ? false : true;
            }
        }


        /// <summary>
        /// Here the on bit 0x400000 sits above the off bit 0x200000, the reverse of most other
        /// pairs. Right after Connect this getter reads false.
        /// </summary>
        public bool UsePolygon
        {
            set
            {
                if (value == true)
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x200000) | 0x400000;
                }
                else
                {
                    EnvironmentValues.ControlSwitch = (EnvironmentValues.ControlSwitch & ~(long)0x400000) | 0x200000;
                }
            }
            get
            {
                return (EnvironmentValues.ControlSwitch & 0x400000) == 0 ? false : true;
            }
        }

        /// <summary>
        /// Passes straight through to EnvironmentValues. Connect sets it to 50, and like the flags
        /// it reaches the device only through SetEnvironment.
        /// </summary>
        public long SlidWindowSize	
        { 
            get { return EnvironmentValues.SlidWindowSize; } 
            set { EnvironmentValues.SlidWindowSize=value; } 
        }
        #endregion


        /// <summary>
        /// env is a struct passed by value, so callers pass EnvironmentValues to send property
        /// changes. Anything the driver writes back through ref lands in this copy, not in
        /// EnvironmentValues. There is no driver or connection check.
        /// </summary>
        public bool SetEnvironment(XD_ENVIRONMENT env)
        {

            return SiemensLaserDll.SL_TaskEnvironment(ref env);
        }

        /// <summary>
        /// Calls the driver directly with no IsConnected check, unlike Reset and GetData; the same
        /// holds for GetModelNumber.
        /// </summary>
        public string GetSerialNumber()
        {
            return SiemensLaserDll.SL_GetSerialNumber();
        }

        public string GetModelNumber()
        {
            return SiemensLaserDll.SL_GetModelNumber();
        }


        /// <summary>
        /// Every entry is +1 or -1. Only the rx and ry columns hold -1, and all three rows are
        /// identical, so the row chosen does not change any sign.
        /// </summary>
        public int[,] DirectionMap =   //Defined: DirectionMap[i][j] 
                                        //                From  Leica \to Siemens
                                        //                i in {Master,Slave,Rotary} 
                                        //                j in {+x,+y,+z,+rx,+ry,+rz}
                                        {{1, 1, 1, -1, -1, 1},
                                        {1, 1, 1, -1, -1, 1},
                                        {1, 1, 1, -1, -1, 1}};

    }
}
