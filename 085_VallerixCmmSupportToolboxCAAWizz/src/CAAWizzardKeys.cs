/*
 * Lists the 38 keys used to store and look up the wizard's configuration data, in four groups
 * separated by blank lines. No values are assigned, so members are numbered from 0 in declaration
 * order.
 */
namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Enumerator of the keys to use for accessing the configuration data.
    /// </summary>
    public enum  CAAWizzardKeys
    {
        CAAWIZZKEY_PATHSETUP,
        CAAWIZZKEY_CMMSETUP,
        CAAWIZZKEY_TEMPERATURESENSOR_SETUP,
        CAAWIZZKEY_LASERSETUP,
        CAAWIZZKEY_MEASURE_HORIZONTALARM_DEFLECTION_FW,
        CAAWIZZKEY_MEASURE_HORIZONTALARMDEFLECTION,
        
        /// <summary>
        /// Align and measure keys alternate for X, Y and Z; R has only a measure key.
        /// </summary>
        CAAWIZZKEY_ALIGN_6PARAM_X,
        CAAWIZZKEY_MEASURE_6PARAM_X,
        CAAWIZZKEY_ALIGN_6PARAM_Y,
        CAAWIZZKEY_MEASURE_6PARAM_Y,
        CAAWIZZKEY_ALIGN_6PARAM_Z,
        CAAWIZZKEY_MEASURE_6PARAM_Z,
        CAAWIZZKEY_MEASURE_6PARAM_R,
  
        CAAWIZZKEY_MEASURE_ROLL_XRX,
        CAAWIZZKEY_MEASURE_PITCH_XRY,
        CAAWIZZKEY_MEASURE_YAW_XRZ,
        CAAWIZZKEY_MEASURE_PITCH_YRX,
        CAAWIZZKEY_MEASURE_ROLL_YRY,
        CAAWIZZKEY_MEASURE_YAW_YRZ,
        CAAWIZZKEY_MEASURE_PITCH_ZRX,
        CAAWIZZKEY_MEASURE_YAW_ZRY,
        CAAWIZZKEY_MEASURE_ROLL_ZRZ,
        CAAWIZZKEY_CONFIGURATION_ANGULAR,
        
        /// <summary>
        /// Inserting a key anywhere shifts every later value; for example, CAAWIZZKEY_SAVE_FINISH
        /// is 37 here.
        /// </summary>
        CAAWIZZKEY_MEASURE_STRAIGHTNESS_XDY,
        CAAWIZZKEY_MEASURE_STRAIGHTNESS_XDZ,
        CAAWIZZKEY_MEASURE_LINEAR_XDX,
        CAAWIZZKEY_MEASURE_STRAIGHTNESS_YDX,
        CAAWIZZKEY_MEASURE_STRAIGHTNESS_YDZ,
        CAAWIZZKEY_MEASURE_LINEAR_YDY,
        CAAWIZZKEY_MEASURE_STRAIGHTNESS_ZDX,
        CAAWIZZKEY_MEASURE_STRAIGHTNESS_ZDY,
        CAAWIZZKEY_MEASURE_LINEAR_ZDZ,
        CAAWIZZKEY_MEASURE_LINEAR_RDR,
        CAAWIZZKEY_CONFIGURATION_ANGULARTRANSLATORIC,
        CAAWIZZKEY_MEASURE_SQUARENESS,
        CAAWIZZKEY_ERRORMAP,
        CAAWIZZKEY_CONFIGURATION,
        CAAWIZZKEY_SAVE_FINISH,
    }
}
