using Meltazo.Calibration.Messaging;

namespace Meltazo.Calibration.Acquisition
{
  /// <summary>
  /// State describing the setup stage of sampling. This state should be used
  /// by both gated and non-gated acquisition systems before samples are
  /// taken, even if all the samples are post-trigger.
  /// </summary>
  /// <remarks>
  /// Completion of this state requires the trigger to be ready and setup.
  /// </remarks>
  public sealed class StartingAcquisitionState : AcquisitionState
  {
    /// <summary>
    /// Private, so the only instance is the shared one in Instance.
    /// </summary>
    private StartingAcquisitionState()
    { }

    /// <inheritdoc/>
    public override double Process(AcquisitionContext context, double value)
    {
      if (context == null)
      {
        throw new System.ArgumentNullException("context");
      }
      // The trigger is armed before the state changes. This way the following state never runs
      // with an unarmed trigger.
      context.Trigger.Arm();

      if (context.AcquisitionKind == AcquisitionKind.TimeBased)
      {
        context.Store.SampleStepSize = context.SampleStepSize;
        context.State = PreTriggerAcquisitionState.Instance;
      }
      else
      {
        // Event-based acquisition always stores one sample per event, whatever step size the
        // context holds.
        context.Store.SampleStepSize = 1;
        context.State = EventBasedAcquisitionState.Instance;
      }

      // Listeners are told only after the store and the next state are set.
      context.Callback.Invoke(AcquisitionNotification.Started);
      return value;
    }

    /// <summary>
    /// Gets the acquisition state.
    /// </summary>
    /// <value>The state instance.</value>
    public static AcquisitionState Instance
    {
      get { return m_state; }
    }

    private static AcquisitionState m_state = new StartingAcquisitionState();
  }
}
