/*
 * Exposes calibration, optical, probe-head and coordinate-transform callbacks as public events
 * whose add and remove accessors forward straight to private delegate fields. Each event maps to
 * exactly one field, and no accessor adds locking or validation.
 */
using System;

namespace Vallerix.Cmm.Server.Devices
{
    public partial class WPC_CMM : IWPC_CMM
    {
        /// <summary>
        /// Adding to a null field leaves only the new handler. Removing a handler that was never
        /// added changes nothing, and removing the last one sets the field back to null, so the
        /// field must be null-checked before it is invoked.
        /// </summary>
        public event Func<Vallerix.Cmm.Driver.Interface.v400.tResponse> o_OpticalStopDataAcquisition { add { cmcOpticalStopDataAcquisition += value; } remove { cmcOpticalStopDataAcquisition -= value; } }
        public event Func<bool, Vallerix.Cmm.Driver.Interface.v400.tResponse> o_OpticalSetTriggersEnabled { add { cmcOpticalSetTriggersEnabled += value; } remove { cmcOpticalSetTriggersEnabled -= value; } }

        public event Vallerix.Cmm.Server.Devices.Interface.d_Cmc_ProbeHead_Send o_ProbeHeadSend { add { cmcProbeHeadSend += value; } remove { cmcProbeHeadSend -= value; } }
        /// <summary>
        /// o_Calibrate and o_Qualify share one signature but write to separate fields, so a handler
        /// attached to one is never reached through the other.
        /// </summary>
        public event Func<Vallerix.Cmm.Server.Devices.Interface.tCalibrationConfig, Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.tCmcPosition, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> o_Calibrate { add { calibrateHandler += value; } remove { calibrateHandler -= value; } }
        public event Func<Vallerix.Cmm.Server.Devices.Interface.tCalibrationConfig, Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.tCmcPosition, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> o_Qualify { add { qualifyHandler += value; } remove { qualifyHandler -= value; } }
        public event Func<Vallerix.Cmm.Server.Devices.Interface.tValidationConfig, Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.tCmcPosition, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> o_Validate { add { validateHandler += value; } remove { validateHandler -= value; } }
        public event Func<Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> o_SetTool { add { toolCalibHandler += value; } remove { toolCalibHandler -= value; } }
        /// <summary>
        /// As with o_SetTool, the event name differs from its field: o_Merge fills
        /// scanCalibPointsHandler.
        /// </summary>
        public event Func<int, Vallerix.Cmm.Driver.Interface.v400.tProbePoint[], Vallerix.Cmm.Driver.Interface.v400.tLineScanPoint[], bool, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> o_Merge { add { scanCalibPointsHandler += value; } remove { scanCalibPointsHandler -= value; } }
        public event Func<int, Vallerix.Cmm.Driver.Interface.v400.tProbePoint[], bool, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> o_CompensatePoints { add { calibPointsHandler += value; } remove { calibPointsHandler -= value; } }
        /// <summary>
        /// With several handlers on one of these Func fields, invoking it returns only the last
        /// handler's code.
        /// </summary>
        public event Func<Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE> o_Abort { add { abortHandler += value; } remove { abortHandler -= value; } }

        /// <summary>
        /// These four events use Calibration delegate types instead of Func, each kept in its own
        /// field.
        /// </summary>
        public event Vallerix.Cmm.Server.Calibration.d_TransformDeflection o_TransformDeflection { add { transformDeflection += value; } remove { transformDeflection -= value; } }
        public event Vallerix.Cmm.Server.Calibration.d_TransformPoints o_TransformPoints { add { transformPoints += value; } remove { transformPoints -= value; } }
        public event Vallerix.Cmm.Server.Calibration.d_TransformVector o_TransformVector { add { transformVector += value; } remove { transformVector -= value; } }
        public event Vallerix.Cmm.Server.Calibration.d_TransformMatrix o_TransformMatrix { add { transformMatrix += value; } remove { transformMatrix -= value; } }
    }
}
