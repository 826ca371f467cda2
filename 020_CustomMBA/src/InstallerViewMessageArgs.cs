/*
 * Event data for a view message: its text, an optional exception and a failure flag; CustomBA logs
 * it and, on failure, shows the text and quits.
 */
namespace CustomMBA
{
    using System;

    internal class InstallerViewMessageArgs : EventArgs
    {
        public InstallerViewMessageArgs()
        {
            Message = string.Empty;
            Failure = false;
            Exception = null;
        }

        public string Message { get; set; }

        public Exception Exception { get; set; }

        public bool Failure { get; set; }
    }
}
