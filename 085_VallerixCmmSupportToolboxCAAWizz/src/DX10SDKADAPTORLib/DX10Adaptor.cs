/*
 * Wraps one ComDX10Adaptor and forwards every member of IMeltazoDX10 to it. Enum values move
 * between the two APIs by casting through int, so each pair of enums must keep the same numbers
 * for the same meaning. The inner XL10 events are raised again as the ML10 events, with this
 * wrapper as the sender.
 */
using Meltazo.Calibration.XLLaserSystem.DX10Sdk;

namespace DX10SDKADAPTORLib
{
    /// <summary>
    /// The DX10 adaptor class the wizard creates. There is no COM here: it hands each call on to
    /// part 001's ComDX10Adaptor, whose XL10 status and mode values have the ML10 layout.
    /// </summary>
    public class DX10Adaptor : IMeltazoDX10
    {
        /// <summary>
        /// Each wrapper owns its own inner adaptor, created with the instance and subscribed to in
        /// the constructor.
        /// </summary>
        private readonly ComDX10Adaptor _adaptor = new ComDX10Adaptor();

        public event _IMeltazoDX10Events_ML10StatusChangedEventHandler ML10StatusChanged;
        public event _IMeltazoDX10Events_ML10UpdatedEventHandler ML10Updated;

        public DX10Adaptor()
        {
            // The handler is copied to a local before the null check, so a listener removed
            // between check and call cannot make the call fail. The status keeps its numeric
            // value.
            _adaptor.XL10StatusChanged += (s, status) => { var h = ML10StatusChanged; if (h != null) h(this, (ML10_STATUS_CODES)(int)status); };
            _adaptor.XL10Updated += s => { var h = ML10Updated; if (h != null) h(this); };
        }

        /// <summary>
        /// Only the value of pbstrSerNum is passed on; the caller's string is never assigned here.
        /// </summary>
        public bool Connect(ref string pbstrSerNum) { return _adaptor.ConnectLaser(pbstrSerNum); }
        public void Disconnect() { _adaptor.Disconnect(); }
        public void ResetDatalink() { _adaptor.ResetDataLink(); }
        public void ResetCompensation() { _adaptor.ResetCompensation(); }
        public void ClearErrors() { _adaptor.ClearErrors(); }
        public void Datum() { _adaptor.Datum(); }
        public void ToggleAveraging() { _adaptor.ToggleAveraging(); }
        public void SetSlowAveraging() { _adaptor.SetSlowAveraging(); }
        public void SetFastAveraging() { _adaptor.SetFastAveraging(); }
        /// <summary>
        /// Forwards to SetTPIn.
        /// </summary>
        public void SetTPIN() { _adaptor.SetTPIn(); }

        public ML10_STATUS_CODES ML10Status { get { return (ML10_STATUS_CODES)(int)_adaptor.XL10Status; } }

        public MEASUREMENT_MODES MeasurementMode
        {
            get { return (MEASUREMENT_MODES)(int)_adaptor.MeasurementMode; }
            set { _adaptor.MeasurementMode = (MeasurementModeKind)(int)value; }
        }

        /// <summary>
        /// The serial number is whatever the inner adaptor reports as its connection string.
        /// </summary>
        public string DX10SerialNumber { get { return _adaptor.ConnectionString; } }
        public EC10_STATUS_CODES EC10Status { get { return (EC10_STATUS_CODES)(int)_adaptor.XC10Status; } }
        public short SignalStrength { get { return (short)_adaptor.SignalStrength; } }

        public AUTO_COMPENSATION_MODES AutoCompensationMode
        {
            get { return (AUTO_COMPENSATION_MODES)(int)_adaptor.AutoCompensationMode; }
            set { _adaptor.AutoCompensationMode = (AutoCompensationModeKind)(int)value; }
        }

        /// <summary>
        /// The sensor status is read through the inner adaptor's own status type and converted
        /// after the call; GetPressure and GetHumidity work the same way.
        /// </summary>
        public double GetAirTemp(out SENSOR_STATUS_CODES pStatus)
        {
            ComSensorStatus status;
            double value = _adaptor.GetAirTemp(out status);
            pStatus = (SENSOR_STATUS_CODES)(int)status;
            return value;
        }

        public double GetPressure(out SENSOR_STATUS_CODES pStatus)
        {
            ComSensorStatus status;
            double value = _adaptor.GetPressure(out status);
            pStatus = (SENSOR_STATUS_CODES)(int)status;
            return value;
        }

        public double GetHumidity(out SENSOR_STATUS_CODES pStatus)
        {
            ComSensorStatus status;
            double value = _adaptor.GetHumidity(out status);
            pStatus = (SENSOR_STATUS_CODES)(int)status;
            return value;
        }

        public double GetLaserMeasurement(out COUNT_STATUS_CODES pStatus)
        {
            CountStatus status;
            double value = _adaptor.GetLaserMeasurement(out status);
            pStatus = (COUNT_STATUS_CODES)(int)status;
            return value;
        }
    }
}
