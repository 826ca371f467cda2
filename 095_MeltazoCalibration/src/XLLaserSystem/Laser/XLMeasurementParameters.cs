using System;
using System.Text;
using System.Globalization;
using Meltazo.Calibration.Instrumentation;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
  #region XLMeasurementParameters
  /// <summary>
  /// Hold the XL measurement parameters.
  /// </summary>
  [Serializable]
  public class XLMeasurementParameters : MeasurementParameters
  {
    #region Private Fields

    /// <summary>
    /// Scales the optical factor into the unit used by Factor; applied in the constructor.
    /// </summary>
    const double StandardUnitFactor = 1e-6;

    double m_opticalFactor;
    bool m_applyArcsineCorrection;
    double m_angularOffset;
    double m_factor;

    #endregion

    #region Public Constructors

    /// <summary>
    /// Initialise this instance
    /// </summary>
    public XLMeasurementParameters() : this(MeasurementKind.Linear, 1.0, false, 0.0) {}

    /// <summary>
    /// Initialise this instance.
    /// </summary>
    public XLMeasurementParameters(MeasurementKind kind, double opticalFactor) : 
        this(kind, opticalFactor, false, 0.0) {}

    /// <summary>
    /// Initialise this instance
    /// </summary>
    public XLMeasurementParameters(MeasurementKind kind, double opticalFactor, 
        bool useArcsineCorrection, double angularOffset) : base(kind)
    {
      m_opticalFactor = opticalFactor;
      m_applyArcsineCorrection = useArcsineCorrection;
      m_angularOffset = angularOffset;

      // Compute the factor
      m_factor = (opticalFactor / 8.0) * StandardUnitFactor;
    }

    #endregion

    #region Public Overrides

    /// <summary>
    /// Returns the parameters as a string
    /// </summary>
    public override string ToString()
    {
      StringBuilder sb = new StringBuilder();

      // Build the string
      sb.Append(base.ToString());
      sb.Append(Environment.NewLine);

      // Invariant culture keeps the text the same on every machine locale, so the output stays
      // parseable and comparable.
      sb.Append("OpticalFactor: " + OpticalFactor.ToString(CultureInfo.InvariantCulture));
      sb.Append(Environment.NewLine);

      sb.Append("ApplyArcsineCorrection: " + ApplyArcsineCorrection.ToString(CultureInfo.InvariantCulture));
      sb.Append(Environment.NewLine);

      sb.Append("AngularOffset: " + AngularOffset.ToString(CultureInfo.InvariantCulture));

      return sb.ToString();
    }

    #endregion Public Overrides

    #region Public Properties

    /// <summary>
    /// Gets the optical factor
    /// </summary>
    public double OpticalFactor
    {
      get { return m_opticalFactor; }
    }

    /// <summary>
    /// Gets the factor 
    /// </summary>
    public double Factor
    {
      get { return m_factor; }
    }

    /// <summary>
    /// Gets a value indicating if arcsine correction should be applied
    /// </summary>
    public bool ApplyArcsineCorrection
    {
      get { return m_applyArcsineCorrection; }
    }

    /// <summary>
    /// Gets the angular offset
    /// </summary>
    public double AngularOffset
    {
      get { return m_angularOffset; }
    }
    #endregion Public Properties
  }
  #endregion XLMeasurementParameters
}
