/*
 * Checks whether a tool's probe module type can be used with a given machine configuration, and
 * tells whether a tool is optical. Only optical tools depend on the configuration: a line scanner
 * must be attached. If it is not, a verbose trace is written using the shared source, version and
 * id, and the check fails. The class keeps no instance state, so its methods can be called in any
 * order.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Reflection;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Devices
{
    public class WPC_TOOLS
    {
        #region "Member variables and properties"
        public static string source = Assembly.GetExecutingAssembly().GetName().Name;
        public static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        public static int baseId = 100000;
        #endregion

        #region "Public functions"

        public bool CheckToolRequirements(tTool tool, CMM_CONF conf)
        {
            switch (tool.ModuleType)
            {
                case CMM_PROBE_TYPE.optical:
                    // A missing scanner is only traced, not thrown, so the caller sees just false.
                    if (conf.IsLineScannerAttached == false)
                    {
                        string mErrorMessage = "WPC_TOOLS.CheckToolRequirements: No line scanner configured!";
                        Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, mErrorMessage);
                        return false;
                    }
                    else
                        return true;
                case CMM_PROBE_TYPE.none:
                case CMM_PROBE_TYPE.calibsphere:
                case CMM_PROBE_TYPE.TTP:
                case CMM_PROBE_TYPE.rigid:
                case CMM_PROBE_TYPE.scanning:
                case CMM_PROBE_TYPE.videoprobe:
                case CMM_PROBE_TYPE.watchprobe:
                case CMM_PROBE_TYPE.Unknown:
                    return true;
                // Any probe type value not listed above is rejected.
                default:
                    return false;
            }
        }

        public bool IsOpticalTool(tTool tool)
        {
            CMM_PROBE_TYPE moduleType = tool.ModuleType;
            if (moduleType == CMM_PROBE_TYPE.optical)
                return true;
            else
                return false;
        }
        #endregion
    }
}
