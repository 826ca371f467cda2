namespace Meltazo.Calibration.Valrevia.Presentation.UI.Services
{
    using System.IO;
    using Microsoft.Win32;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;

    /// <summary>
    /// Class that displays an authentic Windows file system open in browser function
    /// </summary>
    public class OpenFileDialogService : IOpenFileDialogService
    {
        #region IOpenFileDialogService methods

        /// <summary>
        /// Show open file dialog to navigate through file system
        /// </summary>
        /// <param name="startingPath">Default directory path to start with</param>
        /// <param name="title">Title of dialog window</param>
        /// <returns>Chosen path by user;empty string if cancelled</returns>
        public string ShowOpenFileDialog(string startingPath, string title)
        {
            string ret = string.Empty;
            // The file dialog may change the process current directory, so it is saved and put
            // back after the dialog closes.
            string previousDir = System.Environment.CurrentDirectory;
            // A missing or bad directory becomes an empty string, so the dialog falls back to its
            // own default folder.
            startingPath = GetSafeDirPath(startingPath);
            
            var dlg = new OpenFileDialog()
            {
                Filter = this.Filter,
                InitialDirectory = startingPath,
                Title = title
            };

            bool? result = dlg.ShowDialog();

            // ShowDialog gives a nullable bool, so only an explicit true counts as a choice.
            if (result == true)
            {
                ret = dlg.FileName;
            }

            System.Environment.CurrentDirectory = previousDir;

            return ret;
        }
        
        /// <summary>
        /// Gets or sets Filter.
        /// </summary>
        /// <value>The filter to apply when file is being selected</value>
        public string Filter { get; set; }

        /// <summary>
        /// Show open file dialog to navigate through file system
        /// </summary>
        /// <param name="startingPath">Default directory path to start with</param>
        /// <param name="title">Title of dialog window</param>
        /// <returns>Chosen paths by user; null if cancelled</returns>
        public string[] ShowMultiSelectFileDialog(string startingPath, string title)
        {
            // Cancel returns null here, unlike the empty string of the single-file method.
            string[] ret = null;
            string previousDir = System.Environment.CurrentDirectory;
            startingPath = GetSafeDirPath(startingPath);
            
            var dlg = new OpenFileDialog()
            {
                Filter = this.Filter,
                InitialDirectory = startingPath,
                Title = title
            };

            // With Multiselect set, FileNames holds every chosen path.
            dlg.Multiselect = true;

            bool? result = dlg.ShowDialog();

            if (result == true)
            {
                ret = dlg.FileNames;
            }

            System.Environment.CurrentDirectory = previousDir;
            return ret;
        }

        #endregion

        /// <summary>
        /// Method that takes path and returns safe path
        /// </summary>
        /// <param name="startingPath">path to check</param>
        /// <returns>passed in path if it's valid directory path else empty string</returns>
        public static string GetSafeDirPath(string startingPath)
        {
            string ret = string.Empty;
            // Null and empty input both give an empty string; paths that do not exist or are files
            // give an empty string too.
            if (!string.IsNullOrEmpty(startingPath))
            {
                // DirectoryInfo throws on a path with invalid characters, and that exception
                // reaches the caller.
                DirectoryInfo di = new DirectoryInfo(startingPath);
                if (di.Exists)
                {
                    ret = startingPath;
                }
            }

           return ret;
        }   
    }
}
