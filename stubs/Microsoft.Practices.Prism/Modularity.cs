// Stand-in for Prism 5's Microsoft.Practices.Prism.Modularity: modules, a module catalog (also read from XAML)
// and the initializer/manager that create modules from the container and call Initialize.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using System.Windows.Markup;
using Microsoft.Practices.ServiceLocation;

namespace Microsoft.Practices.Prism.Modularity
{
    public interface IModule
    {
        void Initialize();
    }

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ModuleAttribute : Attribute
    {
        public string ModuleName { get; set; }
    }

    public enum InitializationMode
    {
        WhenAvailable,
        OnDemand
    }

    internal enum ModuleState
    {
        NotStarted,
        Initialized
    }

    public class ModuleInfo
    {
        public string ModuleName { get; set; }

        /// <summary>Assembly-qualified name of the module class.</summary>
        public string ModuleType { get; set; }

        /// <summary>Path of the assembly file that holds the module, if not loaded yet.</summary>
        public string Ref { get; set; }

        public InitializationMode InitializationMode { get; set; }

        internal ModuleState State { get; set; }
    }

    public interface IModuleCatalog
    {
        IEnumerable<ModuleInfo> Modules { get; }
        void AddModule(ModuleInfo moduleInfo);
    }

    [ContentProperty("Items")]
    public class ModuleCatalog : IModuleCatalog
    {
        private readonly Collection<ModuleInfo> m_items = new Collection<ModuleInfo>();

        public Collection<ModuleInfo> Items { get { return m_items; } }

        public IEnumerable<ModuleInfo> Modules { get { return m_items; } }

        public void AddModule(ModuleInfo moduleInfo)
        {
            if (moduleInfo == null)
                throw new ArgumentNullException("moduleInfo");
            // A duplicate name throws at once here. Prism's catalog accepts it at this point and
            // throws DuplicateModuleException when it validates.
            if (m_items.Any(m => m.ModuleName == moduleInfo.ModuleName))
                throw new InvalidOperationException("A duplicated module with name " + moduleInfo.ModuleName + " has been found by the loader.");
            m_items.Add(moduleInfo);
        }

        /// <summary>Reads a catalog from a XAML file built into an assembly as a Resource (WPF only).</summary>
        public static ModuleCatalog CreateFromXaml(Uri builderResourceUri)
        {
            var info = System.Windows.Application.GetResourceStream(builderResourceUri);
            if (info == null || info.Stream == null)
                return null;
            using (info.Stream)
                return (ModuleCatalog)XamlReader.Load(info.Stream);
        }
    }

    public interface IModuleInitializer
    {
        void Initialize(ModuleInfo moduleInfo);
    }

    public interface IModuleManager
    {
        void Run();
    }

    public class ModuleInitializer : IModuleInitializer
    {
        private readonly IServiceLocator m_serviceLocator;

        public ModuleInitializer(IServiceLocator serviceLocator)
        {
            m_serviceLocator = serviceLocator;
        }

        /// <summary>Loads the module's type (from its Ref file if need be), creates it from the container and initializes it.</summary>
        public void Initialize(ModuleInfo moduleInfo)
        {
            if (moduleInfo == null)
                throw new ArgumentNullException("moduleInfo");
            Type type = Type.GetType(moduleInfo.ModuleType, false);
            if (type == null && !string.IsNullOrEmpty(moduleInfo.Ref))
            {
                var assembly = Assembly.LoadFrom(moduleInfo.Ref.StartsWith("file://", StringComparison.OrdinalIgnoreCase) ? new Uri(moduleInfo.Ref).LocalPath : moduleInfo.Ref);
                type = assembly.GetType(moduleInfo.ModuleType.Split(',')[0].Trim(), true);
            }
            if (type == null)
                throw new TypeLoadException("Unable to retrieve the module type " + moduleInfo.ModuleType + " from the loaded assemblies.");
            // Failures from resolving the module or from its Initialize call propagate unchanged,
            // whereas Prism's initializer wraps them in ModuleInitializeException.
            var module = (IModule)m_serviceLocator.GetInstance(type);
            module.Initialize();
            moduleInfo.State = ModuleState.Initialized;
        }
    }

    public class ModuleManager : IModuleManager
    {
        private readonly IModuleInitializer m_initializer;
        private readonly IModuleCatalog m_catalog;

        public ModuleManager(IModuleInitializer moduleInitializer, IModuleCatalog moduleCatalog)
        {
            m_initializer = moduleInitializer;
            m_catalog = moduleCatalog;
        }

        /// <summary>Initializes the catalog's modules that are not on demand.</summary>
        public void Run()
        {
            // Modules run in catalog order with no dependency handling, whereas Prism's manager
            // orders modules by their declared dependencies and loads them through module type
            // loaders.
            foreach (var module in m_catalog.Modules.Where(m => m.InitializationMode == InitializationMode.WhenAvailable && m.State == ModuleState.NotStarted).ToList())
                m_initializer.Initialize(module);
        }
    }
}
