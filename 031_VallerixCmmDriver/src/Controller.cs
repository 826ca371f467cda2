/*
 * Exposes the controller operations of the IController interface by passing raw commands, single
 * assignments, single queries and buffers to cmc.Controller and turning each outcome into a
 * tResponse status. Each forwarding method follows the same pattern. It sets its ref output to a
 * neutral value, then calls the device inside lock (cmc), and sets ok only after the call returns.
 * On any exception it records the exception text through Trace with an id offset from baseId, then
 * maps ok to RC_OK or RC_ERROR. The array variants never touch the device and return an error
 * response filled from cErrorResponseFactory, and Reset re-runs cmc.Initialize and reports its
 * boolean result.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Driver.Devices;
using System.Diagnostics;
using Trace = Vallerix.Diagnostics.Trace;

namespace Vallerix.Cmm.Driver
{
    /// <summary>
    /// Inherits the device reference cmc and the version string written into trace events from
    /// CmcHelper; apart from the static event id base it holds no state of its own.
    /// </summary>
    internal class Controller 
        :
        CmcHelper,
        IController
    {

        #region public variables

        #endregion

        #region private variables

        /// <summary>
        /// Base for this class's trace event ids: Send logs 106001, SendAssignment 106002,
        /// SendQuery 106004, SendBuffer 106006, and Reset logs 106001 on both of its failure paths.
        /// </summary>
        private static int baseId
            =
            106000;

        #endregion

        #region public ctors
        /// <summary>
        /// Hands the device to CmcHelper; every method below reaches it through cmc, and nothing
        /// else is set up here.
        /// </summary>
        public Controller(Vallerix.Cmm.Driver.Devices.Cmc cmc)
            :
            base(cmc)
        {

        }

        #endregion

        #region public initializers

        #endregion

        #region public methods

        /// <summary>
        /// Passes command unchanged to cmc.Controller.Send and returns the device's reply through
        /// the ref parameter; the returned tResponse carries only the status code, and its
        /// ErrorResponse is not filled in by this method.
        /// </summary>
        public tResponse Send(
            string command,   
            ref string response)
        {
            
            tResponse response_out
                =
                new tResponse();

            bool ok = false;

            // Cleared before the call, so when the device call throws, a caller who reads the
            // reply sees an empty string rather than the text it passed in.
            response
                =
                "";

            try
            {
                // Holding the lock for the whole exchange keeps any other code that locks the same
                // Cmc object from sending between this command and its reply.
                lock (cmc)
                {
                    response
                        =
                        cmc.Controller.Send(
                            command);

                    // Reached only if the device call returned without throwing; this flag alone
                    // decides the status chosen below.
                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                // The exception is swallowed after its full text is logged as an Error event, so
                // callers learn of the failure only through RC_ERROR.
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 1),
                            ex.ToString());

            }

            if (ok)
            {
                response_out.Code
                    =
                    RETURN_CODES.RC_OK;
            }
            else
            {
                response_out.Code
                    =
                    RETURN_CODES.RC_ERROR;
            }

            return response_out;

        }

        /// <summary>
        /// Forwards one variable name and value to cmc.Controller.SendAssignment under the lock;
        /// only the status comes back, and a throw from the device yields RC_ERROR with event
        /// 106002 logged.
        /// </summary>
        public tResponse SendAssignment(
            string variable,
            double value)
        {
            

            
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    cmc.Controller.SendAssignment(
                            variable,
                            value);

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 2),
                            ex.ToString());
                
            }

            if (ok)
            {
                response.Code
                    =
                    RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code
                    =
                    RETURN_CODES.RC_ERROR;
            }

            return response;
        
        }

        /// <summary>
        /// Does not contact the device. It returns RC_ERROR with ErrorResponse set to the
        /// method-not-implemented number, that number's severity and text from
        /// cErrorResponseFactory, and this method's signature as Method. Neither array is read, so
        /// null arrays or mismatched lengths give the same result.
        /// </summary>
        public tResponse SendAssignments(
            string[] variables, 
            double[] values)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            if (ok)
            {
                response.Code
                    =
                    RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code
                    =
                    RETURN_CODES.RC_ERROR;
                response.ErrorResponse.Number
                    =
                    (int)ERROR_RESPONSE_NUMBERS.ERN_8100_METHODNOTIMPLEMENTED;
                // Severity and Text are looked up by the same enum value; a number missing from
                // the factory's severity table comes back as ERS_0_INFO, and one missing from the
                // text table as Unknown error.
                response.ErrorResponse.Severity
                    =
                    (int)cErrorResponseFactory.GetErrorSeverityFromNumber(
                    ERROR_RESPONSE_NUMBERS.ERN_8100_METHODNOTIMPLEMENTED);
                response.ErrorResponse.Method
                    =
                    "SendAssignments(string[] variables, double[] values)";
                response.ErrorResponse.Text
                    =
                    cErrorResponseFactory.GetErrorTextFromNumber(
                    ERROR_RESPONSE_NUMBERS.ERN_8100_METHODNOTIMPLEMENTED);
            }

            return response;
        
        }

        /// <summary>
        /// Reads one variable from the device through cmc.Controller.SendQuery into the ref value,
        /// under the same lock and error handling as Send.
        /// </summary>
        public tResponse SendQuery(
            string variable, 
            ref double value)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            // Zeroed first, so a failed query leaves value at 0.0 rather than the caller's input;
            // callers must check the status, because 0.0 may also be a real result.
            value
                =
                0.0;

            try
            {
                lock (cmc)
                {
                    value
                        =
                        cmc.Controller.SendQuery(
                            variable);

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                // Logged as event 106004; value keeps the 0.0 set above.
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 4),
                            ex.ToString());
            }

            if (ok)
            {
                response.Code
                    =
                    RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code
                    =
                    RETURN_CODES.RC_ERROR;
            }

            return response;
        
        }

        /// <summary>
        /// Like SendAssignments, answers without the device: values is left exactly as the caller
        /// passed it, and the response carries the method-not-implemented error details.
        /// </summary>
        public tResponse SendQueries(
            string[] variables, 
            ref double[] values)
        {

            tResponse response
                =
                new tResponse();

            bool ok = false;

            if (ok)
            {
                response.Code
                    =
                    RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code
                    =
                    RETURN_CODES.RC_ERROR;
                response.ErrorResponse.Number
                    =
                    (int)ERROR_RESPONSE_NUMBERS.ERN_8100_METHODNOTIMPLEMENTED;
                response.ErrorResponse.Severity
                    =
                    (int)cErrorResponseFactory.GetErrorSeverityFromNumber(
                    ERROR_RESPONSE_NUMBERS.ERN_8100_METHODNOTIMPLEMENTED);
                response.ErrorResponse.Method
                    =
                    "SendQueries(string[] variables, ref double[] values)";
                response.ErrorResponse.Text
                    =
                    cErrorResponseFactory.GetErrorTextFromNumber(
                    ERROR_RESPONSE_NUMBERS.ERN_8100_METHODNOTIMPLEMENTED);
            }

            return response;

        }

        /// <summary>
        /// Same flow as Send but through cmc.Controller.SendBuffer, so the whole buffer goes to the
        /// device in one locked call and its reply comes back in response; a failure logs event
        /// 106006 and leaves response empty.
        /// </summary>
        public tResponse SendBuffer(
            string buffer, 
            ref string response)
        {
            tResponse response_out
                =
                new tResponse();

            bool ok = false;

            response
                =
                "";

            try
            {
                lock (cmc)
                {
                    response
                        =
                        cmc.Controller.SendBuffer(
                            buffer);

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 6),
                            ex.ToString());
               
            }

            if (ok)
            {
                response_out.Code
                    =
                    RETURN_CODES.RC_OK;
            }
            else
            {
                response_out.Code
                    =
                    RETURN_CODES.RC_ERROR;
            }

            return response_out;
        
        }

        /// <summary>
        /// Re-runs cmc.Initialize and maps its boolean result to the status. A false return and a
        /// thrown exception both end in RC_ERROR and both log event 106001, the first with a fixed
        /// message and the second with the exception text.
        /// </summary>
        public tResponse Reset()
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    // Only the Initialize call is locked; the logging and early return below run
                    // after the lock is released.
                    ok = cmc.Initialize();
                }

                if (!ok)
                {
                    Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 1),
                            "Controller reset failed");

                    response.Code
                        =
                        RETURN_CODES.RC_ERROR;

                    // Returning here skips the final ok check, which would have set the same
                    // RC_ERROR.
                    return response;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 1),
                            ex.ToString());
            
            }

            if (ok)
            {
                response.Code
                    =
                    RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code
                    =
                    RETURN_CODES.RC_ERROR;
            }

            return response;
        
        }

        #endregion

        #region internal methods

        #endregion

        #region private methods

        #endregion

    }
}
