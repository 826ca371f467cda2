namespace Meltazo.IO.Usb
{
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// The exception messages of the USBTMC classes, from UsbTmcResources.resx.
    /// </summary>
    internal static class UsbTmcResourceManager
    {
        private static readonly ResourceManager s_resources = new ResourceManager("Meltazo.IO.Usb.UsbTmcResources", typeof(UsbTmcResourceManager).Assembly);

        public static string GetString(string name)
        {
            return s_resources.GetString(name, CultureInfo.CurrentUICulture);
        }
    }
}
