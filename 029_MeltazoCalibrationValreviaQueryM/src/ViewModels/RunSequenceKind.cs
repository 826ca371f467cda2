namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    /// <summary>Specifies the kind of run sequence</summary>
    public enum RunSequenceKind
    {
        /// <summary>The uni directional</summary>
        RunTypeUnidirectional,

        /// <summary>The bidirectional</summary>
        RunTypeBidirectional
    }
}
