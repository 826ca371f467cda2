using Tangram;

namespace ClassMT
{
    /// <summary>
    /// ISO 10360 test manager: passes on the measuring program's events that its
    /// TangramEvents_SinkHelper receives, and keeps the error code of the last program run.
    /// </summary>
    public class CMT
    {
        public int EndProgramError { get; internal set; }

        public event ITangramEvents_OnExecutionStartedEventHandler OnExecutionStarted;
        public event ITangramEvents_OnExecutionProgressEventHandler OnExecutionProgress;
        public event ITangramEvents_OnEndOfProgramEventHandler OnEndOfProgram;
        public event ITangramEvents_OnMessageEventHandler OnMessage;

        internal void Raise_OnExecutionStarted(string DBPath)
        {
            OnExecutionStarted?.Invoke(DBPath);
        }

        internal void Raise_OnExecutionProgress(int Index, int Step, int StepCount)
        {
            OnExecutionProgress?.Invoke(Index, Step, StepCount);
        }

        internal void Raise_OnEndOfProgram(bool OkStatus, string DBPath, int inspectionID, int errCode)
        {
            OnEndOfProgram?.Invoke(OkStatus, DBPath, inspectionID, errCode);
        }

        /// <summary>
        /// With no handler the message stays unhandled with a zero answer.
        /// </summary>
        internal void Raise_OnMessage(string messageID, string prompt, string title, MessageButtons buttons, MessageIcons icon, out MessageAnswer retValue, out bool handled)
        {
            retValue = 0;
            handled = false;
            OnMessage?.Invoke(messageID, prompt, title, buttons, icon, out retValue, out handled);
        }
    }

    /// <summary>
    /// Result of a test manager operation: zero when it went well.
    /// </summary>
    public enum MTResults
    {
        ok = 0,
        errGeneric = -1
    }

    /// <summary>
    /// Execution state of the part program, as the program's events report it.
    /// </summary>
    public enum ExecStatus
    {
        esStarted = 1,
        esEnded = 2
    }
}
