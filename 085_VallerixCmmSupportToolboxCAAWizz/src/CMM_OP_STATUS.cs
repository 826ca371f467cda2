namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Enumerator that lists return codes of the CMM error ISR (interrupt service routine).
    /// </summary>
    public enum CMM_OP_STATUS
    {
        /// <summary>
        /// Zero is success; negative values give the reason the run stopped.
        /// </summary>
        OK = 0,
        UNINIZIALIZED = -1,
        REACHED_END_COORDINATE = -2,
        REACHED_START_COORDINATE = -3,
        ERROR_SEND_MOVES_FAILED = -4
    }

}
