using System.Xml.Serialization;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Axis type of the cmm.
    /// </summary>
    public enum CMMAxisType
    {
        /// <summary>
        /// The order matches the rows of DirectionMap: Master, Slave, Rotary.
        /// </summary>
        Master,
        Slave,
        Rotary,
    }
}
