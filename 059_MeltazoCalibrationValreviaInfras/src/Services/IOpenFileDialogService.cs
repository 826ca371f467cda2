/*
 * Wraps open-file dialogs with a settable Filter: single selection returns a string, multi-select
 * returns an array.
 */
using System;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    public interface IOpenFileDialogService
    {
        string Filter { get; set; }

        string ShowOpenFileDialog(string startingPath, String title);

        string[] ShowMultiSelectFileDialog(string startingPath, string title);
    }
}
