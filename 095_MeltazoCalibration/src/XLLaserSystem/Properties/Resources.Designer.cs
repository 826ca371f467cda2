using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Resources;

namespace Meltazo.Calibration.XLLaserSystem.Properties
{
    /// <summary>
    /// A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [DebuggerNonUserCode]
    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
    internal class Resources
    {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal Resources()
        {
        }

        /// <summary>
        /// Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (ReferenceEquals(resourceMan, null))
                {
                    ResourceManager temp = new ResourceManager("Meltazo.Calibration.XLLaserSystem.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// Overrides the current thread's CurrentUICulture property for all
        /// resource lookups using this strongly typed resource class.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string Argument_AirTempSensorRequired
        {
            get { return ResourceManager.GetString("Argument_AirTempSensorRequired", resourceCulture); }
        }

        internal static string Argument_InvalidAddress
        {
            get { return ResourceManager.GetString("Argument_InvalidAddress", resourceCulture); }
        }

        internal static string Argument_InvalidOffLen
        {
            get { return ResourceManager.GetString("Argument_InvalidOffLen", resourceCulture); }
        }

        internal static string Argument_MeasurementKindNotSupported
        {
            get { return ResourceManager.GetString("Argument_MeasurementKindNotSupported", resourceCulture); }
        }

        internal static string Argument_UnexpectedBufferLength
        {
            get { return ResourceManager.GetString("Argument_UnexpectedBufferLength", resourceCulture); }
        }

        internal static string ArgumentOutOfRange_BiggerThanCollection
        {
            get { return ResourceManager.GetString("ArgumentOutOfRange_BiggerThanCollection", resourceCulture); }
        }

        internal static string ArgumentOutOfRange_InvalidEnum
        {
            get { return ResourceManager.GetString("ArgumentOutOfRange_InvalidEnum", resourceCulture); }
        }

        internal static string ArgumentOutOfRange_NeedNonNegNum
        {
            get { return ResourceManager.GetString("ArgumentOutOfRange_NeedNonNegNum", resourceCulture); }
        }

        internal static string ArgumentOutOfRange_PosNum
        {
            get { return ResourceManager.GetString("ArgumentOutOfRange_PosNum", resourceCulture); }
        }

        internal static string InvalidData_IncorrectMsgLen
        {
            get { return ResourceManager.GetString("InvalidData_IncorrectMsgLen", resourceCulture); }
        }

        internal static string InvalidOperation_NotSupported
        {
            get { return ResourceManager.GetString("InvalidOperation_NotSupported", resourceCulture); }
        }
    }
}
