using System;
using System.Linq;
using System.Reflection;

namespace Meltazo.Calibration
{
    // Inspired by the AssemblyInfo class mentioned here.
    // http://stackoverflow.com/questions/300367/category-subcategory-in-stack-overflow-tagging-system/302371#302371
    // We very much want single read; reading everything into memory. Keeping one individual reflector fo each
    // property will never provide the same read benefits due to repeated/partial accesses.

    public class AssemblyCustomAttributes
    {
        // Ensures we get a default Application populated even though the
        // entry assembly is rarely ever support at design time.
        public static AssemblyCustomAttributes Application { get; private set; }

        /// <summary>
        /// Runs once per AppDomain. GetEntryAssembly returns null when there is no managed entry
        /// point, such as at design time, so the fallback instance supplies fixed values instead of
        /// throwing.
        /// </summary>
        static AssemblyCustomAttributes()
        {
            var assembly = System.Reflection.Assembly.GetEntryAssembly();
            Application = assembly != null ?
                            new AssemblyCustomAttributes(assembly) :
                            new AssemblyCustomAttributes();
        }

        /// <summary>
        /// Default constructor popolates essential properties but sets
        /// everything else to defaults.
        /// </summary>
        private AssemblyCustomAttributes()
        {
            // CustomAttributesLookup stays null on this instance, so Get<T> returns default(T) for
            // every attribute type.
            AssemblyCompany = "Meltazo plc";
            AssemblyProduct = string.Empty;
            AssemblyVersion = new Version(0,0);
            // Here the file version is 0.0, but the reflecting constructor yields null when the
            // attribute is missing or unparsable, so callers must handle both.
            AssemblyFileVersion = new Version(0,0);
        }

        public AssemblyCustomAttributes(Assembly assembly)
        {
            if (assembly == null)
            {
                throw new ArgumentNullException("assembly");
            }
            
            // Avoid triggering a load (e.g. attributes with default constructors),
            // we are going to inlude inherited attributes, we care mostly about the
            // attribute instances themselves, the Usage is not impacted

            // ReSharper disable ImplicitlyCapturedClosure

            CustomAttributesLookup = assembly
                .GetCustomAttributes(true)
                    .ToLookup(x => x.GetType());

            // ReSharper restore ImplicitlyCapturedClosure

            AssemblyVersion = assembly.GetName().Version;
            // The Discover methods read CustomAttributesLookup through Get<T>, so they must run
            // after the lookup is built.
            AssemblyProduct = DiscoverAssemblyProduct();
            AssemblyCompany = DiscoverAssemblyCompany();
            AssemblyFileVersion = DiscoverFileVersion();
        }


        private ILookup<Type, object> CustomAttributesLookup { get; set; }


        /// <summary>
        /// Returns a value from this collection if the attribute is defined, otherwise default(T).
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public T Get<T>()
        {
            // We can be called prior to anything else, and in this mode we have null class instance pointer
            // (e.g. Application static constructor.  This is okay, we instantiate it as empty)

            if (CustomAttributesLookup == null)
            {
                return default(T);
            }

            // A lookup returns an empty sequence for an absent key instead of throwing. Keys are
            // exact runtime types, so an attribute derived from T is not found under typeof(T).
            var exists = CustomAttributesLookup[typeof(T)];
            if (exists.Count() == 0)
            {
                return default(T);
            }

            // When an attribute is applied more than once, only the first instance is returned.
            return (T)exists.First();
        }

        public string AssemblyProduct{ get; private set; }
        public string AssemblyCompany { get; private set; }
        public Version AssemblyFileVersion { get; private set; }
        public Version AssemblyVersion { get; private set; }


        // ReSharper disable ImplicitlyCapturedClosure

        private string DiscoverAssemblyProduct()
        {
            // A missing attribute gives an empty string, never null.
            var attrib = Get<AssemblyProductAttribute>();
            return attrib == null ? string.Empty : attrib.Product;
        }

        private string DiscoverAssemblyCompany()
        {
            var attrib = Get<AssemblyCompanyAttribute>();
            return attrib == null ? string.Empty : attrib.Company;
        }

        private Version DiscoverFileVersion()
        {
            var attrib = Get<AssemblyFileVersionAttribute>();
            if (attrib == null)
            {
                return null;
            }

            Version version;
            if (!Version.TryParse(attrib.Version, out version))
            {
                return null;
            }

            return version;
        }

        // ReSharper restore ImplicitlyCapturedClosure
    }

}
