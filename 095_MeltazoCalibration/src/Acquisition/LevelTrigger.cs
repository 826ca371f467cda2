using System.Threading;

namespace Meltazo.Calibration.Acquisition
{
  /// <summary>
  /// Represents a level trigger.
  /// </summary>
  public class LevelTrigger : Trigger
  {
    #region Public Constructors

    /// <summary>
    /// Create a trigger instance.
    /// </summary>
    public LevelTrigger()
    {
      // NaN means no level is set. IsTriggerDetected never reports a trigger until Level is
      // assigned.
      m_level = double.NaN;
    }

    #endregion Public Constructors

    #region Public Overrides / Public Methods

    /// <summary>
    /// Checks if the trigger state has triggered or not
    /// </summary>
    /// <param name="value">Value to be checked</param>
    /// <returns><see cref="bool"/> indicating if the state is triggered (true) or not (false) </returns>
    public override bool IsTriggerDetected(double value)
    {
      // Read the level once, so the NaN check and the comparison use the same value even if
      // another thread sets Level in between.
      double triggerLevel = Level;
      if ((double.IsNaN(triggerLevel)) ||
          (double.IsNaN(value)))
      {
        // With no level or no valid value, the state is forced to not triggered rather than left
        // at the previous result.
        this.Triggered = false;
      }
      else
      {
        switch (this.TriggerLevelKind)
        {
          case TriggerLevelKind.HigherThan:
            // Strict comparison, so a value equal to the level never triggers in either direction.
            this.Triggered = (value > triggerLevel);
            break;

          // Any unrecognised kind is treated as Low.
          default:
          case TriggerLevelKind.LowerThan:
            this.Triggered = (value < triggerLevel);
            break;
        }
      }
      // Triggered is set before the base call, which decides the result from it.
      return base.IsTriggerDetected(value);
    }

    #endregion Public Overrides / Public Methods

    #region Public Properties

    /// <summary>
    /// Gets or sets the LevelTrigger.TriggerLevelKind for this LevelTrigger.
    /// </summary>
    public TriggerLevelKind TriggerLevelKind
    {
      get { return m_levelKind; }
      set { m_levelKind = value; }
    }

    /// <summary>
    /// Gets or sets the LevelTrigger.Level for this LevelTrigger.
    /// </summary>
    public double Level
    {
      // A CompareExchange of 0.0 against 0.0 never changes the field, but reads the 64-bit double
      // atomically, so a 32-bit process cannot see a half-written value.
      get { return Interlocked.CompareExchange(ref this.m_level, 0.0, 0.0); }
      set
      {
        Interlocked.Exchange(ref this.m_level, value);
      }
    }
    #endregion Public Properties

    #region Private Instance Fields

    double m_level;
    TriggerLevelKind m_levelKind;
    #endregion Private Instance Fields
  }
}
