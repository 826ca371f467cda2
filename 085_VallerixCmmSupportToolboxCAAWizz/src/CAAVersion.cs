/*
 * Identifies the CAA data format version as a numeric enum.
 */
using DX10SDKADAPTORLib;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Support.Wizzard;
using Vallerix.Cmm.Support.Services;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Timers;
using Vallerix.Cmm.Support.Toolbox.Chart;
using Vallerix.Cmm.Support.Toolbox.PropertyViewer;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public enum CAAVersion
    {
        /// <summary>
        /// Undefined is 0, the default of any CAAVersion field that is never set.
        /// </summary>
        Undefined = 0,
        V_1_0 = 0x00000064,
        V_1_1 = 0x0000006E,
        V_1_2 = 0x00000078,
    } //enum CAAVersion
}
