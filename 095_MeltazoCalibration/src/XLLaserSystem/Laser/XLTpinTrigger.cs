using System;
using Meltazo.Calibration.Acquisition;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
  /// <summary>
  /// Create an XL laser trigger.
  /// </summary>
  public class XLTpinTrigger : Trigger
  {
    #region Constructors

    /// <summary>
    /// Constructs an XL laser trigger. 
    /// </summary>
    /// <param name="instrument">XL laser.</param>
    public XLTpinTrigger(XLInstrument instrument)
      : this(instrument, false)
    {
    }

    /// <summary>
    /// Constructs an XL laser trigger. 
    /// </summary>
    /// <param name="instrument">XL laser.</param>
    /// <param name="interpolate">Toggle interpolation on or off.</param>
    public XLTpinTrigger(XLInstrument instrument, bool interpolate)
    {
      if (instrument == null)
        throw new ArgumentNullException("instrument");

      m_instrument = instrument;
      m_interpolate = interpolate;
      // NaN marks "no previous reading", so the first reading can never trigger because there is
      // no earlier reading to pair it with.
      m_lastPoint = double.NaN;
    }

    #endregion

    #region Trigger methods

    /// <summary>
    /// Arm the trigger.
    /// </summary>
    public override void Arm()
    {
      // Reset the trigger.
      m_triggerKind = XLTriggerKind.None;
      // The record is built lazily from the trigger fields, so it is cleared here to stop a record
      // from before arming being returned.
      m_triggerRecord = null;
      // Forgetting the last reading stops the first reading after re-arming from being paired with
      // one taken before arming.
      m_lastPoint = double.NaN;

      // Call the base class method.
      base.Arm();
    }

    /// <summary>
    /// Determine if a value triggers an acquisition.
    /// </summary>
    /// <param name="value">Value to test.</param>
    /// <returns>Returns whether the value triggers an acquisition.</returns>
    public override bool IsTriggerDetected(double value)
    {
      // If no trigger, or this is first data point.
      if (m_instrument.TriggerKind == XLTriggerKind.None ||
          double.IsNaN(m_lastPoint))
      {
        // Not triggered.
        Triggered = false;
      }
      else
      {
        // Get the trigger kind.
        m_triggerKind = m_instrument.TriggerKind;

        // Get the time at which trigger occurred.
        m_triggerTime = m_instrument.TriggerTime;

        // Calibration point between which the trigger occurred.
        m_triggerPoint = m_lastPoint;

        // Calibration point after that at which the trigger occurred.
        m_triggerNextPoint = value;

        // nil any previously established trigger record.
        m_triggerRecord = null;

        // Get the interpolated/nearest neighbour.
        if (Interpolate)
        {
          // The trigger time is resolved against the previous reading and this one, which bracket
          // the pulse.
          TriggerValue = XLTriggerRecord.GetInterpolatedValue(
            m_triggerKind,
            m_triggerTime,
            m_triggerPoint,
            m_triggerNextPoint);
        }
        else
        {
          TriggerValue = XLTriggerRecord.GetNearestNeighborValue(
            m_triggerKind,
            m_triggerTime,
            m_triggerPoint,
            m_triggerNextPoint);
        }

        // It's triggered.
        Triggered = true;

        // Flag if it's an error.
        Error = (m_triggerKind == XLTriggerKind.Double);
      }

      // Store the current value.
      m_lastPoint = value;
      
      // Return the triggered flag.
      return Triggered;
    }

    #endregion

    #region Internals

    /// <summary>
    /// Retrieve a trigger record.
    /// </summary>
    public XLTriggerRecord XLTriggerRecord
    {
      // Built on first read after a trigger and cached until the next trigger or Arm. Null while
      // no trigger kind is recorded.
      get
      {
        // If no previous record, but a trigger has been detected.
        if (m_triggerRecord == null &&
            m_triggerKind != XLTriggerKind.None)
        {
          m_triggerRecord = new XLTriggerRecord(
            m_triggerKind,
            m_triggerTime,
            m_triggerPoint,
            m_triggerNextPoint);
        }

        // Return the record.
        return m_triggerRecord;
      }
    }

    public bool Interpolate
    {
      get
      {
        return m_interpolate;
      }
    }

    #endregion

    #region Fields

    private XLInstrument    m_instrument;
    private XLTriggerRecord m_triggerRecord;
    private double          m_lastPoint;

    /// <summary>
    /// These keep the latest detected trigger. Readings that do not trigger leave them unchanged.
    /// </summary>
    private XLTriggerKind   m_triggerKind;
    private double          m_triggerTime;
    private double          m_triggerPoint;
    private double          m_triggerNextPoint;
    private bool            m_interpolate;

    #endregion
  }
}
