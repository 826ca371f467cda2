/*
 * Exposes the line-scan operations of the driver interface through a scanner member. Each method
 * builds a fresh tResponse and calls the scanner. It sets RC_ERROR when the scanner reports an
 * error state or SCANNER_CHECK_RETURN rejects the returned status; otherwise the response goes
 * back with its code unchanged. GetStatus only reads two flags, while the other methods forward
 * reads, buffer clearing, acquisition start and stop, and trigger enabling.
 */
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Driver
{
    internal class Optical : CmcHelper, IOptical
    {
        public Optical(Vallerix.Cmm.Driver.Devices.Cmc cmc)
            : base(cmc)
        {}

        /// <summary>
        /// Neither flag read returns a status, so the response code is never set here; the caller's
        /// status object is always replaced by a new one.
        /// </summary>
        public tResponse GetStatus(ref tLineScanStatus status)
        {
            var response = new tResponse();
            status = new tLineScanStatus
            {
                IsInErrorState = scanner.IsInErrorState(),
                IsDataAcquisitionStarted = scanner.IsDataAcquisitionStarted(),
            };
            return response;
        }

        public tResponse GetProbePoints(ref tLineScanPoint[] linesExt, int maxNumLines, ref int numLines, int maxNumPoints, ref int numPoints, ref int fifoCount)
        {
            var response = new tResponse();
            // Checked before any read, so no data is pulled while the scanner is in error; the ref
            // counts then stay as the caller passed them.
            if (scanner.IsInErrorState())
            {
                response.Code = RETURN_CODES.RC_ERROR;
                return response;
            }

            // The scanner's DelayTime is passed as the communication delay, so changing that
            // property affects every later read made through here.
            int s = scanner.Get2DData(linesExt, maxNumLines, ref numLines, maxNumPoints, ref numPoints, ref fifoCount, scanner.DelayTime);
			
            // A failed read is reported as RC_ERROR.
            if (!SCANNER_CHECK_RETURN( scanner, "LS.Get2DData", s ))
                response.Code = RETURN_CODES.RC_ERROR;
            return response;
        }

        public tResponse ClearBuffer()
        {
            var response = new tResponse();
            // This and the following methods pass a label naming the scanner call together with
            // its status; any rejection becomes RC_ERROR with no further detail in the response.
            if (!SCANNER_CHECK_RETURN(scanner,"LS.ClearBuffer", scanner.ClearBuffer() ))
                response.Code = RETURN_CODES.RC_ERROR;
            return response;
        }

        public tResponse StartDataAcquisition()
        {
            var response = new tResponse();
            if (!SCANNER_CHECK_RETURN(scanner,"LS.StartDataAcquisition", scanner.StartDataAcquisition() ))
                response.Code = RETURN_CODES.RC_ERROR;
            return response;
        }

        public tResponse StopDataAcquisition()
        {
            var response = new tResponse();
            if (!SCANNER_CHECK_RETURN(scanner,"LS.StopDataAcquisition", scanner.StopDataAcquisition() ))
                response.Code = RETURN_CODES.RC_ERROR;
            return response;
        }

        public tResponse SetTriggersEnabled(bool value)
        {
            var response = new tResponse();
            if (!SCANNER_CHECK_RETURN(scanner,"LS.SetTriggersEnabled", scanner.SetTriggersEnabled(value) ))
                response.Code = RETURN_CODES.RC_ERROR;
            return response;
        }
    }
}
