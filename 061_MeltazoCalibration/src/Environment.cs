/*
 * Resolves Windows special folders such as Documents or ProgramData to paths by passing the enum's
 * numeric value to the native SHGetFolderPath call. It then demands path-discovery permission for
 * the result before returning it.
 */
using System;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;
using System.Text;

namespace Meltazo.Calibration
{
    public static class NativeEnvironment
    {
        [ComVisible(true)]
        public enum KnownSpecialFolder : int
        {
            RoamingAppData = 0x1a,
            ProgramData = 0x23,
            ProgramFilesCommon = 0x2b,
            Cookies = 0x21,
            Desktop = 0,
            DesktopDirectory = 0x10,
            Favorites = 6,
            History = 0x22,
            InternetCache = 0x20,
            LocalAppData = 0x1c,
            ComputerFolder = 0x11,
            Documents = 5,
            Music = 13,
            Pictures = 0x27,
            ProgramFiles = 0x26,
            Programs = 2,
            Recent = 8,
            SendTo = 9,
            StartMenu = 11,
            Startup = 7,
            System = 0x25,
            Templates = 0x15,
            PublicDocuments = 0x2e,
        }

        public static string GetFolderPath(KnownSpecialFolder folder)
        {
            // Rejects any integer cast to the enum that is not one of its named members, putting
            // the number into a localized message.
            if (!Enum.IsDefined(typeof(KnownSpecialFolder), folder))
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture, Properties.Resources.ArgumentOutOfRange_InvalidEnum,
                        (int)folder));
            }

            var builder = new StringBuilder(260);
            NativeMethods.SHGetFolderPath(IntPtr.Zero, (int)folder, IntPtr.Zero, 0, builder);
            var folderPath = builder.ToString();
            // An empty buffer means no path came back; an empty string is then returned without
            // the permission demand.
            if (folderPath.Length == 0)
            {
                return string.Empty;
            }
            // Demand throws a SecurityException when callers up the stack lack path-discovery
            // rights for this folder.
            new FileIOPermission(FileIOPermissionAccess.PathDiscovery, folderPath).Demand();

            return folderPath;
        }
    }
}
