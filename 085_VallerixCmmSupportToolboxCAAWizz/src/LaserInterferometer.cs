/*
 * Base type for laser interferometer devices. It holds the availability, connection and status
 * flags that subclasses such as DX10Laser update, and applies direction and offset to raw
 * readings.
 */
namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public class LaserInterferometer
    {
        public static string Name = "";
        /// <summary>
        /// A plain field that DX10Laser's status handler recomputes on every status change.
        /// </summary>
        public bool ReadyForMeasurement;

        /* ***********************
           * Constructor        *
           **********************/
        #region Constructor

        public LaserInterferometer()
        {
            // Subclasses that override only the getter, as DX10Laser does for DeviceType and
            // IsDriverAvailable, still report their own values; these assignments only fill the
            // base backing fields.
            DeviceType = LASER_DEVICE.Undefined;
            IsDriverAvailable = false;
            IsConnected = false;
            IsReverse = false;
            LaserSignal = 0;
            LaserReading = 0;
            LaserReadingOffset = 0;
            StatusString = "";
        }

        #endregion

        /* ***********************
           * Device Type        *
           **********************/
        #region Device Type

        public virtual LASER_DEVICE DeviceType { get; protected set; }

        #endregion

        /* ***********************
           * Availability       *
           **********************/
        #region Availability Status

        public virtual bool IsDriverAvailable { get; protected set; }

        #endregion

        /* ***********************
           * Connection Status  *
           **********************/
        #region Connection Status

        public bool IsConnected { get; protected set; }

        #endregion

        /* ***********************
           * Measurement        *
           **********************/
        #region Measurement

        public bool IsReverse { get; set; }
        public double LaserSignal { get; set; }
        public double LaserReading { get; set; }
        public double LaserReadingOffset { get; set; }


        /// <summary>
        /// The raw value is kept in LaserReading, then its sign is flipped and the offset added.
        /// Example: reading 2.5 with IsReverse true and offset 10 returns 7.5, while LaserReading
        /// stays 2.5.
        /// </summary>
        public double ProcessReading(double reading)
        {
            LaserReading = reading;

            if (IsReverse)
            {
                reading = -(double)(reading);
            }

            reading = reading + LaserReadingOffset;

            return reading;
        }

        #endregion

        /* ***********************
           * Internal Status    *
           **********************/
        #region Internal Status

        public string StatusString { get; set; }

        #endregion
    }
}
