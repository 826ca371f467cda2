using Meltazo.Calibration.Valrevia.QueryModule.ViewModels;
using System;

namespace Meltazo.Calibration.Valrevia.QueryModule.Commands
{
    /// <summary>Event data for a file operation performed on a set of tests.</summary> 
    public class FileOperationEventArgs : EventArgs
    {
        /// <summary>Initialise a new instance of the <see cref="FileOperationEventArgs"/> class.</summary>
        public FileOperationEventArgs(FileOperationSummaryViewModel fileOperationResult)
        {
            // May be null when the operation never produced a summary, so handlers have to allow
            // for that.
            FileOperationResult = fileOperationResult;
        }

        /// <summary>Gets the result of the file operation on set of test</summary>
        public FileOperationSummaryViewModel FileOperationResult { get; private set; }
    }
}
