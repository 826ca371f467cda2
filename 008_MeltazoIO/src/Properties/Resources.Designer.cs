namespace Meltazo.IO.Properties {
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Strongly-typed resource class for the strings in Resources.resx.
    /// </summary>
    internal class Resources {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal static ResourceManager ResourceManager {
            get {
                if (resourceMan == null) {
                    resourceMan = new ResourceManager("Meltazo.IO.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string Arg_UnmatchedAsyncResult {
            get { return ResourceManager.GetString("Arg_UnmatchedAsyncResult", resourceCulture); }
        }

        internal static string ArgumentOutOfRange_Index {
            get { return ResourceManager.GetString("ArgumentOutOfRange_Index", resourceCulture); }
        }

        internal static string ArgumentOutOfRange_InvalidEnum {
            get { return ResourceManager.GetString("ArgumentOutOfRange_InvalidEnum", resourceCulture); }
        }

        internal static string ArgumentOutOfRange_NeedNonNegNum {
            get { return ResourceManager.GetString("ArgumentOutOfRange_NeedNonNegNum", resourceCulture); }
        }

        internal static string ArgumentOutOfRange_NeedPercentage {
            get { return ResourceManager.GetString("ArgumentOutOfRange_NeedPercentage", resourceCulture); }
        }

        internal static string ArgumentOutOfRange_NeedStrictlyPosNum {
            get { return ResourceManager.GetString("ArgumentOutOfRange_NeedStrictlyPosNum", resourceCulture); }
        }

        internal static string Argument_ArrayPlusOffTooSmall {
            get { return ResourceManager.GetString("Argument_ArrayPlusOffTooSmall", resourceCulture); }
        }

        internal static string Argument_InvalidOffLen {
            get { return ResourceManager.GetString("Argument_InvalidOffLen", resourceCulture); }
        }

        internal static string Argument_StreamNotReadable {
            get { return ResourceManager.GetString("Argument_StreamNotReadable", resourceCulture); }
        }

        internal static string InvalidOperation_EndControlCalledMultiple {
            get { return ResourceManager.GetString("InvalidOperation_EndControlCalledMultiple", resourceCulture); }
        }
    }
}
