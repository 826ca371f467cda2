namespace Meltazo.Calibration.Valrevia.Presentation.UI.Services
{
    using Microsoft.Win32;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;

    /// <summary>
    /// Class that displays an authentic Windows file system save in browser function
    /// </summary>
    public class SaveFileDialogService : ISaveFileDialogService
    {
        #region ISaveFileDialogService types

        /// <summary>
        /// Gets or sets Filter.
        /// </summary>
        /// <value> The filter to apply when file is being saved. </value>
        public string Filter { get; set; }

        /// <summary>
        /// Show file save dialog to navigate through file system
        /// </summary>
        /// <param name="startingPath">Default directory path to start with</param>
        /// <returns>Chosen path by user; empty string if cancelled</returns>
        public string ShowSaveFileDialog(string startingPath)
        {
            string ret = string.Empty;
            // The dialog may change the current directory, so it is saved and restored after.
            string previousDir = System.Environment.CurrentDirectory;
            startingPath = OpenFileDialogService.GetSafeDirPath(startingPath);
            
            // The checked directory goes into FileName, not InitialDirectory, so the dialog opens
            // with that path already in the name box.
            var dlg = new SaveFileDialog()
            {
                Filter = this.Filter,
                FileName = startingPath,
            };

            bool? result = dlg.ShowDialog();

            if (result == true)
            {
                ret = dlg.FileName;
            }

            System.Environment.CurrentDirectory = previousDir;

            return ret;
        }

        /// <summary>
        /// Show file save dialog to navigate through file system
        /// </summary>
        /// <param name="dirPath">Default directory path to start with</param>
        /// <param name="filename">The filename to start the save dialog with</param>
        /// <returns>Chosen path by user; empty string if cancelled</returns>
        public string ShowSaveFileDialog(string dirPath, string filename)
        {
            string ret = string.Empty;
            string previousDir = System.Environment.CurrentDirectory;
            dirPath = OpenFileDialogService.GetSafeDirPath(dirPath);
            
            // Here the directory and the name are set apart, so the dialog opens in the folder
            // with the name suggested.
            var dlg = new SaveFileDialog()
            {
                Filter = this.Filter,
                InitialDirectory = dirPath,
                FileName = filename,
            };

            bool? result = dlg.ShowDialog();

            if (result == true)
            {
                ret = dlg.FileName;
            }

            System.Environment.CurrentDirectory = previousDir;

            return ret;
        }

        /// <summary>
        /// Show file save dialog to navigate through file system in select folder mode
        /// </summary>
        /// <param name="startingPath">Default directory path to start with</param>
        /// <returns>Chosen path by user; empty string if cancelled</returns>
        public string ShowSaveInFolderDialog(string startingPath)
        {
            string ret = string.Empty;
            string previousDir = System.Environment.CurrentDirectory;
            // An empty path leaves the folder browser at its default root.
            startingPath = OpenFileDialogService.GetSafeDirPath(startingPath);

            // The folder picker comes from Windows Forms because WPF has no folder browser.
            var dlg = new System.Windows.Forms.FolderBrowserDialog()
            {
                SelectedPath = startingPath
            };

            System.Windows.Forms.DialogResult result = dlg.ShowDialog();

            // Both OK and Yes are taken as acceptance; any other result returns an empty string.
            if (result == System.Windows.Forms.DialogResult.OK || result == System.Windows.Forms.DialogResult.Yes)
            {
                ret = dlg.SelectedPath;
            }

            System.Environment.CurrentDirectory = previousDir;

            return ret;
        }

        #endregion

    }
}
