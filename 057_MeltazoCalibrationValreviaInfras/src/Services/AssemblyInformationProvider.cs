using System.Diagnostics;
using System.Linq;
using System.Reflection;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    public class AssemblyInformationProvider
    {
        public static string GetShortInformation(Assembly assembly)
        {
            // First() throws InvalidOperationException when the assembly lacks the attribute, so
            // each attribute read here must be declared on the assembly.
            var product = (AssemblyProductAttribute)assembly.GetCustomAttributes(typeof(AssemblyProductAttribute), false).First();
            var company = (AssemblyCompanyAttribute)assembly.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false).First();
            var copyright = (AssemblyCopyrightAttribute)assembly.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false).First();

            return product.Product + " v" + assembly.GetName().Version + " " + copyright.Copyright;
        }

        public static string GetLonsbroughVersion()
        {
            Assembly driverAssembly = Assembly.LoadFile(System.IO.Path.Combine(GetApplicationPath(), "Meltazo.Calibration.Explore.exe"));
            var company = (AssemblyCompanyAttribute)driverAssembly.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false).First();
            var product = (AssemblyProductAttribute)driverAssembly.GetCustomAttributes(typeof(AssemblyProductAttribute), false).First();
            FileVersionInfo fileVersion = FileVersionInfo.GetVersionInfo(driverAssembly.Location);
            // Uses the file's ProductVersion resource string rather than the assembly version that
            // GetVersionAsString returns, so the two can differ.
            var version = fileVersion.ProductVersion;

            return company.Company + " " + product.Product + " " + version;
        }

        public static string GetVersionAsString()
        {
            Assembly driverAssembly = Assembly.LoadFile(System.IO.Path.Combine(GetApplicationPath(), "Meltazo.Calibration.Explore.exe"));
            var version = driverAssembly.GetName().Version;

            return version.ToString();
        }

        public static string GetProductName()
        {
            var driverAssembly = Assembly.LoadFile(System.IO.Path.Combine(GetApplicationPath(), "Meltazo.Calibration.Explore.exe"));
            var product = (AssemblyProductAttribute)driverAssembly.GetCustomAttributes(typeof(AssemblyProductAttribute), false).First();

            return product.Product.ToString();
        }

        public static string GetApplicationPath()
        {
            // GetExecutingAssembly is the assembly containing this class, so the result is this
            // library's folder, not necessarily the host process's.
            return System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        }
    }
}
