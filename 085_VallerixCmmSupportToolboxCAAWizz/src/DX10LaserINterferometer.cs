/*
 * Adapts a COM laser adaptor to the LaserInterferometer base so the wizard can drive the device.
 * The constructor tries to create the adaptor and records whether that worked, seeds the averaging
 * and status fields, then calls AddHandlers; the finalizer calls RemoveHandlers and disconnects.
 * Commands such as Connect, Datum, averaging switches, T-pin and measurement mode are forwarded to
 * the adaptor only when the driver exists or the connection flag is set. The status-change handler
 * decodes the adaptor's bit flags into averaging state, a readable message and the inherited
 * ReadyForMeasurement flag, then may clear errors, throttled to once per 500 ms. Helper methods
 * check for, kill and relaunch the driver's server process by name.
 */
using System;
using DX10SDKADAPTORLib;
using Vallerix.Math.Statistics;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class DX10Laser : LaserInterferometer
    {
        /// <summary>
        /// Display name for this device. It is a separate static field from
        /// LaserInterferometer.Name, so the value read depends on which type the code names.
        /// </summary>
        public static string Name = "Meltazo ML10 / XL-80";

        /// <summary>
        /// Null when creating the adaptor threw a COMException. IsConnected can only become true
        /// through Connect, which returns early without a driver, so methods guarded only by
        /// IsConnected never reach a null adaptor.
        /// </summary>
        private DX10SDKADAPTORLib.DX10Adaptor dx10;

        /// <summary>
        /// Indexed by AveragingMode: 0 gives "0.25 sec" and 1 gives "4 sec". Any other
        /// AveragingMode value makes the lookups below throw IndexOutOfRangeException.
        /// </summary>
        public string[] averagingModeString = { "0.25 sec", "4 sec" };
        public MovingAverager Averager = new MovingAverager(40);
        private bool _IsDriverAvailable;
        /// <summary>
        /// Time of the last automatic ClearErrors. Because it starts at construction, auto-recovery
        /// is suppressed for the first 500 ms after the object is created.
        /// </summary>
        private DateTimeOffset TimestampClearErrors = DateTimeOffset.Now;

        /* ***********************
           * Constructor        *
           **********************/
        #region Constructor

        public DX10Laser()
        {
            // Runs first so that dx10 and _IsDriverAvailable are set before AddHandlers and every
            // later member reads them.
            this.CheckDriverAvailability();

            AveragingEnabled = false;
            AveragingMode = 0;
            IsTPin = true;
            // The status counts as not responding until the first status-change event replaces it.
            DX10Status = ML10_STATUS_CODES.ML10_NOT_RESPONDING;


            this.AddHandlers();
        }

        ~DX10Laser()
        {
            this.RemoveHandlers();


            // Without a driver dx10 is null, so Disconnect is skipped; RemoveHandlers above still
            // runs in either case.
            if (!_IsDriverAvailable)
            {
                return;
            }

            this.Disconnect();
        }

        #endregion

        /* ***********************
           * Device Type        *
           **********************/
        #region Device Type

        public override LASER_DEVICE DeviceType
        {
            get { return LASER_DEVICE.Meltazo_ML10_XL80; }
        }

        #endregion

        /* ***********************
           * Availability.      *
           **********************/
        #region Availability Status

        public override bool IsDriverAvailable
        {
            get { return _IsDriverAvailable; }
        }

        /// <summary>
        /// Assumes the driver is present, then falls back on failure. Only COMException is caught,
        /// so any other exception from creating the adaptor propagates out of the constructor.
        /// </summary>
        private void CheckDriverAvailability()
        {
            _IsDriverAvailable = true;

            try
            {
                dx10 = new DX10SDKADAPTORLib.DX10Adaptor();
            }
            catch (System.Runtime.InteropServices.COMException ex1)
            {
                _IsDriverAvailable = false;
                dx10 = null;

                System.Windows.Forms.MessageBox.Show("Meltazo DX10 Driver is not installed!");
            }
        }

        #endregion

        /* ***********************
           * Connection Status  *
           **********************/
        #region Connection Status

        public bool Connect(ref string serialnr)
        {
            if (!_IsDriverAvailable)
            {
                return false;
            }

            // Drops any existing link first. serialnr is passed by ref, so the adaptor can write a
            // serial number back to the caller.
            dx10.Disconnect();
            IsConnected = dx10.Connect(ref serialnr);
            if (IsConnected)
            {
                // Compensation is reset only after a successful connect.
                dx10.ResetCompensation();
            }

            return IsConnected;
        }

        public void Disconnect()
        {
            if (!_IsDriverAvailable)
            {
                return;
            }

            // The flag is cleared before the adaptor call, so IsConnected-guarded methods stop
            // forwarding even if the adaptor's Disconnect throws.
            IsConnected = false;
            dx10.Disconnect();
        }

        #endregion

        /* ***********************
           * Measurement        *
           **********************/
        #region Measurement

        #endregion

        /* ***********************
           * Error Handling     *
           **********************/
        #region Handlers

        private void dx10_ML10StatusChanged(object obj, ML10_STATUS_CODES newVal)
        {
            // Example: a status with LONG_TERM_AVERAGING_ON set and AVERAGING_ON clear gives
            // AveragingEnabled false and AveragingMode 1, the "4 sec" entry.
            AveragingEnabled = !((newVal & ML10_STATUS_CODES.ML10_AVERAGING_ON) == 0);
            AveragingMode = (((newVal & ML10_STATUS_CODES.ML10_LONG_TERM_AVERAGING_ON) == 0) ? 0 : 1);
            DX10Status = newVal;
            StatusString = GetErrorString(newVal);

            // Readiness stays true unless one of the eight fault bits below is set. BEAM_LOW and
            // PREHEAT produce status text but do not block measurement; a status with only
            // BEAM_LOW gives "Beam low!" while ReadyForMeasurement stays true.
            bool isReady = true;

            if ((newVal & ML10_STATUS_CODES.ML10_BEAM_LOSS) != 0)
            {
                isReady = false;
            }

            if ((newVal & ML10_STATUS_CODES.ML10_STABILITY_LOSS) != 0)
            {
                isReady = false;
            }

            if ((newVal & ML10_STATUS_CODES.ML10_LASER_TOO_COLD) != 0)
            {
                isReady = false;
            }

            if ((newVal & ML10_STATUS_CODES.ML10_LASER_TOO_HOT) != 0)
            {
                isReady = false;
            }

            if ((newVal & ML10_STATUS_CODES.ML10_LASER_UNSTABLE) != 0)
            {
                isReady = false;
            }

            if ((newVal & ML10_STATUS_CODES.ML10_LASER_FAIL) != 0)
            {
                isReady = false;
            }

            if ((newVal & ML10_STATUS_CODES.ML10_NOT_RESPONDING) != 0)
            {
                isReady = false;
            }

            if ((newVal & ML10_STATUS_CODES.ML10_HIGH_SPEED_ERROR) != 0)
            {
                isReady = false;
            }

            this.ReadyForMeasurement = isReady;

            // Called last, so the status fields are already updated when recovery runs.
            this.TryAutoRecoverOnError(newVal);
        }

        private void dx10_ML10Updated(object obj)
        {
            if (!AveragingEnabled)
            {
                // The sender is cast to IMeltazoDX10; a sender of another type makes ml10 null,
                // and the next line then throws NullReferenceException.
                IMeltazoDX10 ml10 = (obj as IMeltazoDX10);
                COUNT_STATUS_CODES status;
                // The reading is scaled by 1000, and the adaptor reports its count status through
                // the out parameter.
                double value = (ml10.GetLaserMeasurement(out status)) * 1000.0d;
            }
        }

        /// <summary>
        /// Only BEAM_LOSS, LASER_FAIL and HIGH_SPEED_ERROR trigger ClearErrors. Nothing happens
        /// without a driver or an open connection.
        /// </summary>
        public void TryAutoRecoverOnError(ML10_STATUS_CODES newVal)
        {
            if (!IsDriverAvailable | !IsConnected)
            {
                return;
            }

            bool mustResetUsingClearError = false;

            if ((newVal & ML10_STATUS_CODES.ML10_BEAM_LOSS) != 0)
            {
                mustResetUsingClearError = true;
            }

            if ((newVal & ML10_STATUS_CODES.ML10_LASER_FAIL) != 0)
            {
                mustResetUsingClearError = true;
            }

            if ((newVal & ML10_STATUS_CODES.ML10_HIGH_SPEED_ERROR) != 0)
            {
                mustResetUsingClearError = true;
            }

            // Throttle example: if the last clear was at T, an error event at T+200 ms is ignored,
            // and one at T+700 ms clears errors and moves the timestamp to T+700.
            double diffInMillis = DateTimeOffset.Now.Subtract(TimestampClearErrors).TotalMilliseconds;
            if (mustResetUsingClearError && diffInMillis > 500)
            {
                this.ClearErrors();
                TimestampClearErrors = DateTimeOffset.Now;
            }
        }

        /// <summary>
        /// The checks run in priority order and the first set bit wins, so BEAM_LOW together with
        /// LASER_FAIL yields "Beam low!". A status with none of these bits returns an empty string.
        /// </summary>
        public string GetErrorString(ML10_STATUS_CODES code)
        {
            if ((code & ML10_STATUS_CODES.ML10_BEAM_LOW) != 0)
            {
                return "Beam low!";
            }

            if ((code & ML10_STATUS_CODES.ML10_BEAM_LOSS) != 0)
            {
                return "Beam loss!";
            }

            if ((code & ML10_STATUS_CODES.ML10_STABILITY_LOSS) != 0)
            {
                return "Stability loss!";
            }

            if ((code & ML10_STATUS_CODES.ML10_PREHEAT) != 0)
            {
                return "Preheating";
            }

            if ((code & ML10_STATUS_CODES.ML10_LASER_TOO_COLD) != 0)
            {
                return "Laser too cold!";
            }

            if ((code & ML10_STATUS_CODES.ML10_LASER_TOO_HOT) != 0)
            {
                return "Laser too hot!";
            }

            if ((code & ML10_STATUS_CODES.ML10_LASER_UNSTABLE) != 0)
            {
                return "Laser unstable!";
            }

            if ((code & ML10_STATUS_CODES.ML10_LASER_FAIL) != 0)
            {
                return "Laser failed!";
            }

            if ((code & ML10_STATUS_CODES.ML10_NOT_RESPONDING) != 0)
            {
                return "Laser not responding!";
            }

            if ((code & ML10_STATUS_CODES.ML10_HIGH_SPEED_ERROR) != 0)
            {
                return "High speed error!";
            }

            return string.Empty;
        }

        #endregion

        /* ***********************
           * Interaction        *
           **********************/
        #region Interaction

        public DX10Adaptor Adaptor
        {
            // Exposes the raw adaptor, which is null when the driver is missing. Calls made
            // through it skip the availability and connection guards used here.
            get { return dx10; }
        }

        /// <summary>
        /// COM failures here are shown in a message box instead of being thrown to the caller.
        /// </summary>
        public void Reset()
        {
            if (!IsDriverAvailable)
            {
                return;
            }

            if (!IsConnected)
            {
                return;
            }

            try
            {
                dx10.ResetDatalink();
            }
            catch (System.Runtime.InteropServices.COMException ex1)
            {
                System.Windows.Forms.MessageBox.Show(ex1.Message, "DX10 Error");
            }
        }

        public void ClearErrors()
        {
            if (!IsConnected)
            {
                return;
            }

            try
            {
                dx10.ClearErrors();
            }
            catch (System.Runtime.InteropServices.COMException ex1)
            {
                System.Windows.Forms.MessageBox.Show(ex1.Message, "DX10 Error");
            }
        }

        public void Datum()
        {
            if (!IsConnected)
            {
                return;
            }

            // Unlike Reset and ClearErrors, this call has no try block, so a COMException reaches
            // the caller; the same holds for the other forwarding commands below.
            dx10.Datum();
        }

        public void ToggleAveraging()
        {
            if (!IsConnected)
            {
                return;
            }

            dx10.ToggleAveraging();
        }

        /// <summary>
        /// Mode 0 requests slow averaging and mode 1 requests fast averaging. The returned label
        /// comes from AveragingMode as it is at return time, and AveragingMode itself changes only
        /// when the status handler runs.
        /// </summary>
        public string SwitchAveragingMode()
        {
            if (!IsConnected)
            {
                return null;
            }

            switch (AveragingMode)
            {
                case 0:
                    dx10.SetSlowAveraging();
                    break;
                case 1:
                    dx10.SetFastAveraging();
                    break;
            }

            return averagingModeString[AveragingMode];
        }

        public int GetAveragingMode()
        {
            return AveragingMode;
        }

        public string GetAveragingModeString()
        {
            return averagingModeString[AveragingMode];
        }

        /// <summary>
        /// Forwards the T-pin command only; IsTPin is not changed here.
        /// </summary>
        public void SetTPin()
        {
            if (!IsConnected)
            {
                return;
            }

            dx10.SetTPIN();
        }

        public void SetMeasurementMode(MEASUREMENT_MODES mode)
        {
            if (!IsConnected)
            {
                return;
            }

            dx10.MeasurementMode = mode;
        }

        #endregion

        /* ***********************
           * Properties         *
           **********************/
        #region Properties

        public bool AveragingEnabled { get; set; }

        /// <summary>
        /// Holds 0 (0.25 s) or 1 (4 s). The status handler sets it from the long-term averaging
        /// bit.
        /// </summary>
        public int AveragingMode { get; set; }

        public bool IsTPin { get; set; }

        public ML10_STATUS_CODES DX10Status { get; set; }



        public MEASUREMENT_MODES GetMeasurementMode()
        {
            if (!IsConnected)
            {
                return MEASUREMENT_MODES.MEASUREMENT_INDETERMINATE;
            }

            UInt32 status = (uint)(dx10.ML10Status);
            // The mode sits in bits 20 to 22 of the status word. Example: status 0x00300000
            // shifted right by 20 and masked with 7 gives mode 3.
            MEASUREMENT_MODES mode = (MEASUREMENT_MODES)((status >> 20) & 7);
            return mode;
        }

        /// <summary>
        /// Returns milliseconds: 250 for mode 0, 4000 for mode 1, and 0 for any other mode.
        /// </summary>
        public double GetAveragingTime()
        {
            double averagingTime = 0;

            int averagingMode = this.GetAveragingMode();
            if (averagingMode == 1)
            {
                averagingTime = 4 * 1000;
            }
            else if (averagingMode == 0)
            {
                averagingTime = 0.25 * 1000;
            }

            return averagingTime;
        }

        public bool IsDX10ServerOnline()
        {
            bool isOnline = System.Diagnostics.Process.GetProcessesByName("DX10Server").Length > 0;

            return isOnline;
        }

        /// <summary>
        /// Kills the first process whose name matches case-insensitively, waits, relaunches it from
        /// the same executable path and returns true. If none matches, it starts the default path
        /// and returns false even when that launch succeeds. Exceptions from MainModule, Kill or
        /// StartProcess in the loop are not caught.
        /// </summary>
        public bool RestartDX10Server()
        {
            bool isSuccess = false;
            string processName = "DX10Server";

            //Try to restart the process
            System.Diagnostics.Process[] processes = System.Diagnostics.Process.GetProcesses();
            foreach (System.Diagnostics.Process process in processes)
            {
                string name = process.ProcessName;
                name = name.ToLower();
                if (name.CompareTo(processName.ToLower()) == 0)
                {
                    string fileName = process.MainModule.FileName;
                    process.Kill();
                    // Process.Kill does not wait for the process to exit, so this 100 ms pause
                    // sits between the kill and the relaunch.
                    System.Threading.Thread.Sleep(100);
                    StartProcess(fileName);

                    isSuccess = true;
                    return isSuccess;
                }
            }

            //Try to start the process from default location
            string path = @"C:\Program Files (x86)\Meltazo Calibration\DX10Server.exe";
            try
            {
                this.StartProcess(path);
            }
            catch (System.Exception ex1)
            {
                System.Windows.Forms.MessageBox.Show("Unable to start process\n'" + path + "'!\nPlease review Meltazo driver installation.", "Error");
            }

            return isSuccess;
        }

        /// <summary>
        /// Any exception from Process.Start reaches the caller; RestartDX10Server catches it only
        /// on its default-path attempt.
        /// </summary>
        public void StartProcess(string path)
        {
            System.Diagnostics.ProcessStartInfo psi = new System.Diagnostics.ProcessStartInfo();
            psi.FileName = path;
            System.Diagnostics.Process.Start(psi);
        }

        #endregion
    }

}
