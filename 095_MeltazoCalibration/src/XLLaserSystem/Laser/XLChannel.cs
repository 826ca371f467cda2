using System;
using Meltazo.Calibration.Instrumentation;
using Meltazo.Calibration.Compensation;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
  /// <summary>
  /// Channel instance.
  /// </summary>
  public class XLChannel : Channel
  {
    #region Constructors

    /// <summary>
    /// Create a generic, non-inverted XL channel.
    /// </summary>
    public XLChannel(XLInstrument instrument) : this("XL Laser", instrument)
    {
    }

    /// <summary>
    /// Create a named XL Channel.
    /// </summary>
    /// <param name="name">Channel name.</param>
    public XLChannel(string name, XLInstrument instrument)
    : base(name, instrument)
    {
    }

    #endregion

    #region Channel overrides

    /// <summary>
    /// Resets the data filter used on the channel.
    /// </summary>
    public override void ResetFilter()
    {
      // Reset the base data filter.
      base.ResetFilter();

      // Reset the lambda data filter.
      m_isChannelReset = true;
    }

    /// <summary>
    /// Processes the specified data value to take the value through the channel (to be - for example - 
    /// displayed to a user) and return the value it is taken to.
    /// </summary>
    /// <param name="value">Value to process.</param>
    /// <returns>Value after processing.</returns>
    public override double Process(double value)
    {
      // The base processing runs first. The reset flag is cleared after it, so IsReset stays true
      // only until the first value after ResetFilter.
      value = base.Process(value);
      m_isChannelReset = false;

      XLInstrument instrument = XLInstrument;
      
      // An instrument error forces NaN and skips conversion. Lambda is still captured below, so it
      // reflects the latest reading even for rejected values.
      if (instrument.InError)
        value = double.NaN;
      m_lambda = instrument.Lambda;

      // Only numbers are converted: reading × Factor × lambda. With arcsine correction the product
      // is treated as a sine about AngularOffset, in radians. For example, a product of 0.2 and an
      // offset of 0.3 give asin(0.2 + 0.2955) − 0.3 ≈ 0.218. Sums outside [-1, 1] give NaN.
      if (!double.IsNaN(value))
      {
        // Get the measurement parameters the channel is configured with.
        XLMeasurementParameters measurementParameters = XLMeasurementParameters;

        // Apply the correction factor for linear/angular mode and the lambda reading.
        value = value * measurementParameters.Factor * m_lambda.ValueOf;

        // If required apply arcsine correction (for angular mode).
        if (measurementParameters.ApplyArcsineCorrection)
        {
          // Add the sine of the angular offset.
          value = value + Math.Sin(measurementParameters.AngularOffset);

          // If the resulting value is outside the range for a valid arcsine function.
          if (value < -1.0 || value > 1.0)
          {
            // The calculated value is NaN.
            value = double.NaN;
          }
          else // Result is in range.
          {
            // Do the arcsine calc.
            value = Math.Asin(value) - measurementParameters.AngularOffset;
          }
        }
      }

      // NaN on instrument error, NaN from the base, or an out-of-range arcsine.
      return value;
    } // method Process

    #endregion

    #region Internals

    /// <summary>
    /// Gets the measurement parameters being used by this channel.
    /// </summary>
    public XLMeasurementParameters XLMeasurementParameters
    {
      get
      {
        // The cast throws if the base holds parameters of another type.
        return (XLMeasurementParameters) MeasurementParameters;
      }
    }

    /// <summary>
    /// Gets the laser head instrument being used by this channel.
    /// </summary>
    public XLInstrument XLInstrument
    {
      get
      {
        // The cast throws if the base holds an instrument of another type.
        return (XLInstrument) Instrument;
      }
    }

    /// <summary>
    /// Gets the lambda reading being used by the channel.
    /// </summary>
    public LambdaReading Lambda
    {
      get
      {
        return m_lambda;
      }
    }

    /// <summary>
    /// Gets the last reset status for the data filter.
    /// </summary>
    public bool IsReset
    {
      get
      {
        return m_isChannelReset;
      }
    }
    #endregion

    #region Fields
    
    private LambdaReading m_lambda;
    private bool m_isChannelReset;

    #endregion
  }
}
