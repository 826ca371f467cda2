namespace CustomMBA
{
    using System;
    using System.Linq;
    using System.Windows;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.ViewModel;
    using System.Reflection;

    /// <summary>
    /// <see cref="MainViewModel"/> provides data to <see cref="MainWindow"/>.
    /// </summary>
    internal class MainViewModel : NotificationObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MainViewModel"/> class.
        /// </summary>
        public MainViewModel()
        {
            // Reads the attributes of the assembly this code lives in, not the process entry
            // assembly, so the values describe the installer front end itself.
            var assemblyInfo = Assembly.GetExecutingAssembly();
            // First() throws if the assembly carries no AssemblyCompany attribute, so removing it
            // from the assembly info stops construction.
            var assemblyCompany =
                (AssemblyCompanyAttribute)assemblyInfo.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false).First();
            var assemblyProduct =
                (AssemblyProductAttribute)assemblyInfo.GetCustomAttributes(typeof(AssemblyProductAttribute), false).First();

            this.VersionNumber = $"{assemblyInfo.GetName().Version.Major}.{assemblyInfo.GetName().Version.Minor}";
        }

        /// <summary>
        /// Gets or sets the version number.
        /// </summary>
        /// <value>
        /// Application version number.
        /// </value>
        public string VersionNumber { get; set;  }

    }
}
