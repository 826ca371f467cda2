/*
 * Holds one laser reading: the value, the connection status, the instrument error flags and the
 * parameters it was taken under. The full constructor adds NotRespondingError when the value is
 * NaN and no errors are set apart from BeamBright or LowLaserSignal. Valid and Status are not
 * stored; each access recomputes them from the fields. The shorter constructors build a
 * placeholder with value 0.0, Undefined connection and NotRespondingError, so such a reading is
 * invalid.
 */
using System;
using Meltazo.Calibration.XLLaserSystem.Laser;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
[global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses", Justification = "It is instantiated through ComDX10Adaptor.")]
internal class Dx10SdkLaserReading
{
    private double m_value;
    private XLInstrumentErrorKinds m_xlErrors;
    private DX10SdkMeasurementParameters m_measurementParameters;
    private ConnectionStatus m_connectionStatus;

    public Dx10SdkLaserReading()
        : this(new DX10SdkMeasurementParameters())
    {
    }

    /// <summary>
    /// With these defaults Valid is false and Status contains NotResponding.
    /// </summary>
    public Dx10SdkLaserReading(DX10SdkMeasurementParameters measurementParameters)
        : this(0.0, ConnectionStatus.Undefined, XLInstrumentErrorKinds.NotRespondingError, measurementParameters)
    {
    }

    public Dx10SdkLaserReading(double value, ConnectionStatus connection, XLInstrumentErrorKinds errors, DX10SdkMeasurementParameters measurementParameters)
    {
    	m_value = value;
    	m_measurementParameters = measurementParameters;

		// Without a valid connection, no value is returned (not even a NaN).
		if (((errors & ~(XLInstrumentErrorKinds.BeamBright | XLInstrumentErrorKinds.LowLaserSignal)) == XLInstrumentErrorKinds.None) && Double.IsNaN(value))
			errors |= XLInstrumentErrorKinds.NotRespondingError;
    	// Example: errors = BeamBright with a NaN value leaves None after masking, so
    	// NotRespondingError is added. Errors = Preheat leaves Preheat after masking, so nothing
    	// is added.
    	m_xlErrors = errors;

    	m_connectionStatus = connection;
    }

    public bool Valid
    {
        get
        {
            // IsValid runs again on each read of this property.
            return IsValid(m_value, m_connectionStatus, m_xlErrors);
        }
    }

    public double ValueOf
    {
        get { return m_value; }
    }

    public XLStatus Status
    {
        get 
		{
            return ConvertToXLStatus(MeasurementMode, m_connectionStatus, m_xlErrors);
        }
    }

	public MeasurementModeKind MeasurementMode
	{
		get { return m_measurementParameters.MeasurementMode; }
	}

    /// <summary>
    /// Translates each instrument error flag into XLStatus bits. BeamLow sets BeamLoss and
    /// BeamBright sets BeamLow. NotRespondingError, Alarm and InvalidValue all end up as
    /// NotResponding.
    /// </summary>
    private static XLStatus ConvertToXLStatus(MeasurementModeKind mode, ConnectionStatus connection, XLInstrumentErrorKinds xlErrors)
    {
		XLStatus xlStatus = XLStatus.None;
	    
		if ((xlErrors & XLInstrumentErrorKinds.BeamLow) == XLInstrumentErrorKinds.BeamLow)
			xlStatus |= XLStatus.BeamLoss;
		if ((xlErrors & XLInstrumentErrorKinds.BeamBright) == XLInstrumentErrorKinds.BeamBright)
			xlStatus |= XLStatus.BeamLow;
		if ((xlErrors & XLInstrumentErrorKinds.HighSpeedError) == XLInstrumentErrorKinds.HighSpeedError)
			xlStatus |= XLStatus.HighSpeedError;
		if ((xlErrors & XLInstrumentErrorKinds.Preheat) == XLInstrumentErrorKinds.Preheat)
			xlStatus |= XLStatus.Preheat;
		if ((xlErrors & XLInstrumentErrorKinds.FringeFrequency) == XLInstrumentErrorKinds.FringeFrequency)
			xlStatus |= XLStatus.StabilityLoss;
		if ((xlErrors & XLInstrumentErrorKinds.NoLaserLight) == XLInstrumentErrorKinds.NoLaserLight)
			xlStatus |= XLStatus.LaserFail;
		if ((xlErrors & XLInstrumentErrorKinds.NotRespondingError) == XLInstrumentErrorKinds.NotRespondingError)
			xlStatus |= XLStatus.NotResponding;
		if ((xlErrors & XLInstrumentErrorKinds.Alarm) == XLInstrumentErrorKinds.Alarm)
			xlStatus |= XLStatus.NotResponding;
		if ((xlErrors & XLInstrumentErrorKinds.InvalidValue) == XLInstrumentErrorKinds.InvalidValue)
			xlStatus |= XLStatus.NotResponding;
	    
		// A connection other than Connected always adds NotResponding and leaves the mode bits
		// empty.
		if (connection != ConnectionStatus.Connected)
		{
			xlStatus |= XLStatus.NotResponding;
		}
		else
		{
			// The mode number is shifted into bit 20 and up, the region masked by
			// XLStatus.MeasurementMode (0x00700000). For example, Angular (3) adds 0x00300000.
			xlStatus = (XLStatus)(((int)xlStatus) | (((int)mode) << 20));
		}

		return xlStatus;
	}

	/// <summary>
	/// Validates the instrument reading.
	/// </summary>
	/// <param name="value">Distance measured.</param>
	/// <param name="connection">Measurement status.</param>
	/// <param name="xlErrors">Instrument errors..</param>
	/// <returns>True if the value is valid.</returns>
	private static bool IsValid(double value, ConnectionStatus connection, XLInstrumentErrorKinds xlErrors)
	{
		if (connection != ConnectionStatus.Connected)
			return false;

		// Only BeamBright and LowLaserSignal are tolerated; any other error flag makes the reading
		// invalid whatever the value.
		if ((xlErrors & ~(XLInstrumentErrorKinds.BeamBright | XLInstrumentErrorKinds.LowLaserSignal)) != XLInstrumentErrorKinds.None)
			return false;
		
		// A NaN value fails even when the reading is connected and has no errors.
		if (Double.IsNaN(value))
			return false;

		return true;
	}
}
}
