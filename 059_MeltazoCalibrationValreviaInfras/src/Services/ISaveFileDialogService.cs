/*
 * Wraps save dialogs with a settable Filter, returning a path string; one overload also takes a
 * filename, another targets a folder.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    public interface ISaveFileDialogService
    {
        string Filter { get; set; }

        string ShowSaveFileDialog(string startingPath);

        string ShowSaveInFolderDialog(string startingPath);

        string ShowSaveFileDialog(string startingPath, string filename);
    }
}
