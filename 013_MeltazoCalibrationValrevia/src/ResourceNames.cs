namespace Meltazo.Calibration.Valrevia
{
  /// <summary>
  /// Resource keys used within calibration.
  /// </summary>
  internal static class ResourceNames
  {
    /// <summary>
    /// The name of the Storyboard resource used for user interface transitions.
    /// </summary>
    public const string EntryStoryboardName = "InTransition";

    /// <summary>
    /// The name of the exit Storyboard resource used for user interface transitions.
    /// </summary>
    public const string ExitStoryboardName = "OutTransition";

  }
}
