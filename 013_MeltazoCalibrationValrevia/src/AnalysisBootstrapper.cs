/*
 * Builds the application's Unity container within Prism's bootstrapping sequence. It first applies
 * the container configuration from the executable's config file. It then scans every DLL beside
 * the entry assembly and registers the commands, plugins, analysis modules and test repositories
 * it finds, matching them by interface name. One test repository becomes the shared default: the
 * one matching a name taken from the API configuration in library mode or from the -database
 * argument otherwise, with a Mongo repository as the fallback when none matches, and the same name
 * also picks the current database configuration. In library mode no shell window is created;
 * otherwise CmdArgs must be set before Run, since both the scan and the shell read it.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Interop;

using Microsoft.Practices.Prism;
using Microsoft.Practices.Prism.Logging;
using Microsoft.Practices.Prism.UnityExtensions;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Configuration;
using Microsoft.Win32;

using Meltazo.Calibration.Valrevia.Api;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0;
using Meltazo.Calibration.Valrevia.Presentation.UI;
using Meltazo.Calibration.Valrevia.Presentation.UI.Services;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia
{
    /// <summary>
    /// Entry point for program
    /// </summary>
    public class AnalysisBootstrapper : UnityBootstrapper, IDisposable
    {
        /// <summary>
        /// Fixed at construction; when true, no shell window is created and the requested
        /// repository name comes from the API configuration instead of CmdArgs.
        /// </summary>
        private readonly bool m_libraryMode;
        /// <summary>
        /// Used both to pick a database configuration by short name and to pick the active
        /// ITestRepository by full or simple type name; empty means no preference, so every
        /// repository found counts as active.
        /// </summary>
        private string m_testRepositoryRequested;
        /// <summary>
        /// Folder under local application data used by the logger and by the settings files removed
        /// on first launch; static, so it is shared by all instances.
        /// </summary>
        private static string m_folderPath = "Explore";
        private static string m_product = "Meltazo CARTO - Explore";
        private static string m_globalSettingsPath = "GlobalSettings.xml";
        /// <summary>
        /// Resolved once when the type is first used, so all the settings paths below share this
        /// root.
        /// </summary>
        private static string m_localAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
        private static string m_sortAnalysisSettingsPath = "SortSettings.xml";
        private static string m_databaseConfigPath = "DatabaseConfiguration_Beta.xml";
        private static string m_combinedReportConfigPath = "CombineReportSortSettings.xml";

        /// <summary>
        /// Null until ScanAndRegisterAnalysisModules creates the logger; every registration step
        /// that logs depends on it being set first.
        /// </summary>
        private ILoggerFacade m_logger;
        /// <summary>
        /// Reset before each scan and set by RegisterRepository when an active repository is found;
        /// it decides whether the Mongo fallback is registered.
        /// </summary>
        private bool m_repositoryAdded;

        /// <summary>
        /// Constructor of bootstrapper without library support
        /// </summary>
        public AnalysisBootstrapper()
        {
            m_libraryMode = false;
            m_testRepositoryRequested = string.Empty;
        }

        /// <summary>
        /// Constructor of bootstrapper
        /// </summary>
        /// <param name="libraryMode"> Indicates whether the application is run with Library support-</param>
        public AnalysisBootstrapper(bool libraryMode)
        {
            m_libraryMode = libraryMode;
            if (m_libraryMode)
            {
                // In library mode the repository name is read from the API test repository
                // configuration and trimmed; outside library mode it stays empty here and is
                // replaced from CmdArgs during the scan.
                m_testRepositoryRequested = ApiTestRepositoryConfigManager.Instance.Configuration.TestRepositoryName.Trim();
            }
            else
            {
                m_testRepositoryRequested = string.Empty;
            }
        }

        /// <summary>
        /// Gets or sets the command line arguments for the analysis
        /// </summary>
        public CommandLineArgs CmdArgs { get; set; }

        /// <summary>
        /// To check if the firstTime launch
        /// </summary>
        /// <returns> true if it is the first launch
        ///           false if it is the second launch
        /// </returns>
        public static bool IsFirstLaunch()
        {
            try
            {
                // OpenSubKey returns null for a missing key, so a missing Software or company key
                // throws on the next call and the catch below yields false.
                if (Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Meltazo plc").OpenSubKey(m_product) != null)
                {
                    // A missing FirstLaunchPending value is null, which Convert.ToBoolean turns
                    // into false; a string such as "True" or a nonzero number gives true.
                    return Convert.ToBoolean(Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Meltazo plc").OpenSubKey(m_product).GetValue("FirstLaunchPending"), CultureInfo.CurrentCulture);
                }

                // something wrong with the registry return false value for FirstLaunchPending
                return false;
            }
            catch (System.Exception)
            {
                // if registry fails return false value for FirstLaunchPending
                return false;
            }
        }

        public void Dispose()
        {
            // Releases managed state through the virtual overload, then tells the garbage
            // collector that no finalizer run is needed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Configure the service locator
        /// </summary>
        protected override void ConfigureServiceLocator()
        {
            base.ConfigureServiceLocator();

            // The unity section is read from the config file of this assembly's own location
            // rather than the current directory, and is applied to the container named
            // "container"; if the section is missing, the cast yields null and Configure throws.
            System.Configuration.Configuration config = ConfigurationManager.OpenExeConfiguration(Assembly.GetExecutingAssembly().Location);
            UnityConfigurationSection section = (UnityConfigurationSection)config.GetSection("unity");
            section.Configure(Container, "container");

            // Scanning runs after the configuration, so anything the config file registers is
            // already in the container when the scan resolves services.
            ScanAndRegisterAnalysisModules();
        }

        /// <summary>
        /// Creates the shell of the application.
        /// </summary>
        /// <returns> the <see cref="AnalysisShell"/>, or null in library mode </returns>
        protected override DependencyObject CreateShell()
        {
            // Library mode returns no shell, so no main window is ever created; otherwise the
            // container builds the shell with its dependencies injected.
            if (m_libraryMode)
            {
                return null;
            }

            return Container.Resolve<AnalysisShell>();
        }

        /// <summary>
        /// clean up memory
        /// </summary>
        /// <param name="disposing"> flag for clean up memory</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_logger = null;
            }
        }

        /// <summary>
        /// Initialisation method. 
        /// </summary>
        protected override void InitializeShell()
        {
            base.InitializeShell();

            if (!m_libraryMode)
            {
                // Registers the parsed arguments so that views and modules resolved later can take
                // CommandLineArgs as a dependency.
                Container.RegisterInstance(typeof(CommandLineArgs), CmdArgs);

                Application window = System.Windows.Application.Current;
                // CreateShell produced an AnalysisShell outside library mode, so this cast holds.
                window.MainWindow = (AnalysisShell)Shell;
                window.MainWindow.Show();
            }
        }

        private void RegisterRepository(Type type, Assembly assembly, bool isActiveTestRepository)
        {
            m_logger.Log("Registered ITestRepository:" + type.FullName + " in " + assembly.GetName().Name, Category.Info, Priority.High);
            // Every repository type is registered under its full name as a named, per-resolve
            // mapping, so any of them can still be resolved by name.
            Container.RegisterType(typeof(ITestRepository), type, type.FullName);
            if (isActiveTestRepository)
            {
                // The active one also becomes the unnamed default with a container-controlled
                // lifetime, so a plain Resolve of ITestRepository yields one shared instance; if
                // several are active, each later registration replaces the earlier default.
                Container.RegisterType(typeof(ITestRepository), type, null, new ContainerControlledLifetimeManager());
                m_repositoryAdded = true;
            }
        }

        private void ScanAndRegisterAnalysisModules()
        {
            // Before search for settings remove them from local app if it is the first launch
            if (IsFirstLaunch())
            {
                DeleteTheExistingGlobalSettingsFile();
            }

            // Created before anything else in the scan because RegisterRepository and
            // VerifyInterfaces log through m_logger.
            FileBasedTextLogger logger = new FileBasedTextLogger(m_folderPath, false);

            if (!m_libraryMode)
            {
                // CmdArgs must be set outside library mode; the -database value replaces the empty
                // name from the constructor.
                logger.IsEnabled = CmdArgs.IsLoggingEnabled;
                m_testRepositoryRequested = CmdArgs.SelectedDatabaseRepository;
            }

            m_logger = logger;

            Container.RegisterInstance(typeof(ILoggerFacade), m_logger);

            DatabaseConfigurationService databaseService = new DatabaseConfigurationService();
            databaseService.Load(false);
            // The requested repository (-database NAME) is the configuration of that short name; the
            // repository provider, made below, takes it.
            databaseService.Current = databaseService.AvailableConfigs.FirstOrDefault(c => string.Equals(c.ShortName, m_testRepositoryRequested, StringComparison.OrdinalIgnoreCase)) ?? databaseService.Current;
            // Registered before the scan so the Mongo fallback below can resolve it.
            Container.RegisterInstance<IDatabaseConfigurationService>(databaseService);
            // Only files directly in the entry assembly's folder are scanned; subfolders are not
            // searched.
            DirectoryInfo fileInfo = new DirectoryInfo(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location));
            IEnumerable<FileInfo> files = fileInfo.EnumerateFiles();
            PresentationModule presentationUIModules = new PresentationModule(Container);

            m_repositoryAdded = false;

            RegisterAnalysisModulesPluginsCommands(files);

            if (!m_repositoryAdded)
            {
                // No scanned repository matched the requested name, or none was found, so a Mongo
                // repository becomes the shared default, built from the unit service, a new
                // localisation service and the database configuration chosen above.
                Container.RegisterInstance<ITestRepository>(new MongoRepository(Container.Resolve<IUnitService>(), new LocalisedResourceService(), Container.Resolve<IDatabaseConfigurationService>()), new ContainerControlledLifetimeManager());
            }

            // Resolved after the scan, so an IXmlSerializationService registered by the config
            // file or by a scanned assembly can satisfy it.
            SettingsManager settings = new SettingsManager(Container.Resolve<IXmlSerializationService>());
            Container.RegisterInstance<SettingsManager>(settings, new ContainerControlledLifetimeManager());

            DefaultPluginArguments arguments = new DefaultPluginArguments();
            Container.RegisterInstance<IPluginArguments>(arguments, new ContainerControlledLifetimeManager());

            InfrastructureModule infrastructure = new InfrastructureModule(Container);
            // Initialised last, once the logger, the repository, the settings and the plugin
            // arguments are all in the container.
            infrastructure.Initialize();
        }

        private void RegisterAnalysisModulesPluginsCommands(IEnumerable<FileInfo> files)
        {
            foreach (FileInfo fileInfo in files)
            {
                // The extension match ignores case, so both .dll and .DLL files are tried; every
                // other file is skipped.
                if (fileInfo.Extension.Equals(".DLL", StringComparison.OrdinalIgnoreCase))
                {
                    try
                    {
                        // Every managed DLL in the folder is loaded and all of its types are
                        // checked, including the program's own assemblies.
                        Assembly analysisModuleAssembly = Assembly.LoadFile(fileInfo.FullName);
                        Module[] assemblies = analysisModuleAssembly.GetModules();

                        foreach (Module mod in assemblies)
                        {
                            // GetTypes throws ReflectionTypeLoadException if any type cannot be
                            // loaded, which sends control to the first catch and skips the rest of
                            // that assembly.
                            Type[] analysisTypes = mod.GetTypes();
                            foreach (Type analysisType in analysisTypes)
                            {
                                // Check interfaces to determine whether this is an IPlugin, an IApplicationCommand or an IAnalysisModule.
                                VerifyInterfaces(analysisType, analysisModuleAssembly);
                            }
                        }
                    }
                    catch (ReflectionTypeLoadException)
                    {
                        m_logger.Log(fileInfo.Name + " Unable to load as analysis module. Skip...", Category.Exception, Priority.High);
                        continue;
                    }
                    catch (BadImageFormatException)
                    {
                        // A native DLL has no managed image, so loading it throws
                        // BadImageFormatException.
                        m_logger.Log(fileInfo.Name + " This may be a c++ module. Skip...", Category.Exception, Priority.High);
                        continue;
                    }
                    catch (Exception ex)
                    {
                        // Any other failure is logged with its stack trace, and the scan moves on
                        // to the next file instead of stopping.
                        m_logger.Log(fileInfo.Name + " loading error. Skipping it. \n" + ex.Message + "\n" + ex.StackTrace, Category.Exception, Priority.High);
                        continue;
                    }
                }
            }
        }

        /// <summary>
        /// Check if the file exists. If exists delete it. Delete the files stored in the local application data path
        /// </summary>
        private void DeleteTheExistingGlobalSettingsFile()
        {
            // Delete the files stored in the local application data path
            try
            {
                m_folderPath = "Explore";
                // Each path is the local application data folder, then Explore, then the file
                // name, for example GlobalSettings.xml.
                string configFilePath = m_localAppDataPath + "\\" + m_folderPath + "\\" + m_globalSettingsPath;
                string plotSettingsPath = m_localAppDataPath + "\\" + m_folderPath + "\\" + m_sortAnalysisSettingsPath;
                string databaseConfigFilePath = m_localAppDataPath + "\\" + m_folderPath + "\\" + m_databaseConfigPath;
                string combinedReportSettingsPath = m_localAppDataPath + "\\" + m_folderPath + "\\" + m_combinedReportConfigPath;

                if (File.Exists(configFilePath))
                {
                    File.Delete(configFilePath);
                }

                if (File.Exists(plotSettingsPath))
                {
                    File.Delete(plotSettingsPath);
                }

                if (File.Exists(databaseConfigFilePath))
                {
                    File.Delete(databaseConfigFilePath);
                }

                if (File.Exists(combinedReportSettingsPath))
                {
                    File.Delete(combinedReportSettingsPath);
                }
            }

            catch (Exception)
            {
                // A failure on any delete abandons the remaining deletes silently, and startup
                // continues with whatever files are left.
                return;
            }
        }

        private void VerifyAndRegisterRepository(Type type, Assembly assembly)
        {
            // Active when no name was requested, or when the name equals the type's full or simple
            // name ignoring case; for example, a requested "localrepository" matches a type whose
            // Name is LocalRepository.
            bool isActive = string.IsNullOrEmpty(m_testRepositoryRequested)
                || string.Equals(type.FullName, m_testRepositoryRequested, StringComparison.OrdinalIgnoreCase)
                || string.Equals(type.Name, m_testRepositoryRequested, StringComparison.OrdinalIgnoreCase);
            RegisterRepository(type, assembly, isActive);
        }

        private void VerifyInterfaces(Type type, Assembly assembly)
        {
            // Interfaces are matched by simple Name only, so an interface with the same name from
            // another namespace also counts.
            Type[] interfaces = type.GetInterfaces();

            foreach (Type itype in interfaces)
            {
                // Interfaces and abstract types are never registered, since the container could
                // not construct them.
                if (!type.IsInterface && !type.IsAbstract)
                {
                    if (itype.Name == typeof(IApplicationCommand).Name)
                    {
                        Container.RegisterType(typeof(IApplicationCommand), type, type.FullName, new ContainerControlledLifetimeManager());
                        m_logger.Log("Added new command:" + type.FullName + " in " + assembly.GetName().Name, Category.Info, Priority.High);
                        // After a command, plugin or analysis match the loop stops, so a type
                        // implementing two of these is registered only under whichever one
                        // GetInterfaces lists first.
                        break;
                    }

                    if (itype.Name == typeof(IPlugin).Name)
                    {
                        Container.RegisterType(typeof(IPlugin), type, type.FullName, new ContainerControlledLifetimeManager());
                        m_logger.Log("Added new plugin:" + type.FullName + " in " + assembly.GetName().Name, Category.Info, Priority.High);
                        break;
                    }

                    if (itype.Name == typeof(IAnalysisModule).Name)
                    {
                        Container.RegisterType(typeof(IAnalysisModule), type, type.FullName, new ContainerControlledLifetimeManager());
                        m_logger.Log("Added new analysis:" + type.FullName + " in " + assembly.GetName().Name, Category.Info, Priority.High);
                        break;
                    }

                    if (itype.Name == typeof(ITestRepository).Name)
                    {
                        // This branch has no break, so the loop goes on to check the repository
                        // type's remaining interfaces.
                        VerifyAndRegisterRepository(type, assembly);
                    }
                }
            }
        }
    }
}
