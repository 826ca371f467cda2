/*
 * Passes each WPC callback from the host to s by calling the i_Wpc method of the same name with
 * the same arguments, on the caller's thread and with nothing returned.
 */
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public partial class ServerIpp : IServerIpp
    {
        // wpi
        public void i_WpcModeChanged(Vallerix.Cmm.Driver.Interface.v400.CMM_MODES mode) { s.i_WpcModeChanged(mode); }
        public void i_WpcActualPosition(tCmcPosition position) { s.i_WpcActualPosition(position); }
        public void i_WpcError(CMM_ERROR error) { s.i_WpcError(error); }
        public void i_WpcKeyPressed(string key) { s.i_WpcKeyPressed(key); }
        public void i_WpcHomeStatus(CMM_HOME_STATUS status) { s.i_WpcHomeStatus(status); }
        public void i_WpcGoTo(int tag, EOM_STATUS status, tCmcPosition point) { s.i_WpcGoTo(tag, status, point); }
        public void i_WpcPtMeas(int tag, MEAS_STATUS status, Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] points) { s.i_WpcPtMeas(tag, status, points); }
        public void i_WpcUnexpectedError(string err) { s.i_WpcUnexpectedError(err); }
        public void i_WpcCalibrated(CALIB_RETURN_CODE status, tCalibrationResult result) { s.i_WpcCalibrated(status, result); }
        public void i_WpcQualified(CALIB_RETURN_CODE status, tCalibrationResult result) { s.i_WpcQualified(status, result); }
        /// <summary>
        /// Only the status reaches s; the PH_ERROR argument is not passed on.
        /// </summary>
        public void i_WpcToolAligned(CMM_ALIGN_STATUS status, PH_ERROR error){ s.i_WpcToolAligned(status); }
        /// <summary>
        /// Both test-status callbacks are accepted and dropped here, and s is not called.
        /// </summary>
        public void i_WpcISO10360TestStatus(ISO10360_STATUS status) { }
        public void i_WpcZRZTestStatus(ZRZ_STATUS status) { }
        public void i_WpcAborted (CMM_ABORT_STATUS status) { s.i_WpcAborted(status); }
    }
}
