/*
 * Defines a plain data class holding a single settable Name string.
 */
namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public class CMMTSensorsEntry
    {
        public string Name
        {
            get;
            set;
        }
    };

}
