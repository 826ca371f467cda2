using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using Microsoft.Practices.Prism.Logging;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// A Text file based logger service.
    /// </summary>
    public class FileBasedTextLogger : ILoggerFacade
    {
        #region Fields

        private readonly string m_filePath;
        private readonly string m_appName;

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="FileBasedTextLogger" /> class.
        /// </summary>
        /// <param name="applicationName">Name of the application.</param>
        /// <param name="clearPrevious">if set to <c>true</c> [clear previous log file].</param>
        public FileBasedTextLogger(string applicationName, bool clearPrevious)
        {
            // The log lives in the temp folder, named after the application: for example "App"
            // gives "<temp>\App.Log.txt".
            m_filePath = System.IO.Path.GetTempPath();
            m_appName = applicationName;
            if (clearPrevious)
            {
                try
                {
                    var fi = new FileInfo(this.FilePath);
                    // A missing or locked log file only writes a debug message, so construction
                    // never fails because of the log file.
                    fi.Delete();
                }
                catch (Exception ex)
                {
                    Debug.WriteLine(ex.Message);
                }
            }

            // IsEnabled is still false while the constructor runs, so this line is never written.
            this.Log("Created Logger for " + applicationName, Category.Info, Priority.None);
        }

        /// <summary>
        /// Gets the file path.
        /// </summary>
        /// <value>
        /// The file path.
        /// </value>
        public string FilePath
        {
            get
            {
                return Path.Combine(m_filePath, this.m_appName + ".Log.txt");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether logger is enabled or not.
        /// </summary>
        /// <value><c>true</c> if this instance is enabled; otherwise, <c>false</c>.</value>
        public bool IsEnabled { get; set; }

        /// <summary>
        /// Logs the specified message.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="category">The category.</param>
        /// <param name="priority">The priority.</param>
        public void Log(string message, Category category, Priority priority)
        {
            // Logging is off until IsEnabled is set.
            if (!this.IsEnabled)
            {
                return;
            }

            try
            {
                // The file is opened in append mode and closed on every call; a failure is only
                // written to debug output and never reaches the caller.
                var sw = new StreamWriter(this.FilePath, true);
                // Lines look like "[2000-01-31T09:05:00] [Info] [None] {message}", with a sortable
                // timestamp.
                var dt = DateTime.Now.ToString("s");
                var logType = Enum.GetName(typeof(Category), category);
                var sb = new StringBuilder();
                sb.Append("[" + dt + "] ");
                sb.Append("[" + logType + "] ");
                sb.Append("[" + priority + "] ");
                sb.Append("{" + message + "}");
                sw.WriteLine(sb.ToString());
                sw.Flush();
                sw.Close();
            }
            catch (Exception ex)
            {
                Debug.WriteLine(ex.Message);
            }
        }
    }
}
