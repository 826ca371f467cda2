/*
 * Exposes the probe settings of the IProbe interface. It copies values between the interface's
 * transfer types and the probe options on cmc, plus the desired deflection kept in the scan mode
 * settings. Every method works inside lock (cmc), so a copy of several fields cannot interleave
 * with other code locking the same Cmc object, and ok is set only after the last assignment. On
 * any exception, the exception text is logged through Trace with an id from baseId before RC_OK or
 * RC_ERROR is returned. The 3x3 calibration matrix moves element by element, row 0 to the X
 * fields, row 1 to Y and row 2 to Z. Per-axis deflections map X, Y and Z to P, Q and R, and
 * getters that fill a tDeflection cast each stored value to int.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Driver.Devices;
using System.Diagnostics;
using Trace = Vallerix.Diagnostics.Trace;

namespace Vallerix.Cmm.Driver
{
    /// <summary>
    /// Holds no state beyond the static id base; the device and the version string used in trace
    /// events come from CmcHelper.
    /// </summary>
    internal class Probe 
        :
        CmcHelper,
        IProbe
    {
        #region public variables

        #endregion

        #region private variables

        /// <summary>
        /// Base for trace event ids: 105001 and 105002 for the calibration matrix getter and
        /// setter, 105003 for the zero deflection offset, 105004 for reading the zero deflection
        /// probe point flag, 105006 for SetEnabled, and 105005 for every other method here.
        /// </summary>
        private static int baseId
            = 
            105000;

        #endregion

        #region public ctors
        /// <summary>
        /// Hands the device to CmcHelper; every method below reaches it through cmc.
        /// </summary>
        public Probe(Vallerix.Cmm.Driver.Devices.Cmc cmc)
            :
            base(cmc)
        {
            
        }

        #endregion

        #region public initializers

        #endregion

        #region public methods

        /// <summary>
        /// Copies the stored calibration matrix into the caller's tMatrix one element per field;
        /// for example store[1, 2] becomes Y3 and store[2, 0] becomes Z1.
        /// </summary>
        public tResponse GetCalibrationMatrix(
            ref tMatrix matrix)
        {
            
            tResponse response
                =
                new tResponse();

            bool ok = false;

            // Reset before anything is read, so on failure the caller gets a fresh tMatrix, or, if
            // the copy throws partway, one whose earlier fields are set and later ones are not.
            matrix
                =
                new tMatrix();

            double[,] store
                =
                new double[3, 3];

            try
            {
                lock (cmc)
                {
                    // Indexing up to [2, 2] needs the stored array to be at least 3x3; a smaller
                    // or null array throws inside the try, and the method returns RC_ERROR with
                    // event 105001 logged.
                    store
                        =
                        cmc.Options.Probe.CalibrationMatrix;

                    matrix.X1
                    =
                    store[0, 0];

                    matrix.X2
                    =
                    store[0, 1];

                    matrix.X3
                    =
                    store[0, 2];

                    matrix.Y1
                    =
                    store[1, 0];

                    matrix.Y2
                    =
                    store[1, 1];

                    matrix.Y3
                    =
                    store[1, 2];

                    matrix.Z1
                    =
                    store[2, 0];

                    matrix.Z2
                    =
                    store[2, 1];

                    matrix.Z3
                    =
                    store[2, 2];

                    // Set only after the ninth element is copied; any earlier throw skips it.
                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                // Exceptions never leave the method: the text is logged, and the caller sees only
                // RC_ERROR, with ErrorResponse left as new tResponse() created it.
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

        /// <summary>
        /// Builds a new 3x3 array from the tMatrix using the same row layout that
        /// GetCalibrationMatrix reads, then assigns it to the probe options in one step.
        /// </summary>
        public tResponse SetCalibrationMatrix(
            tMatrix matrix)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            // A fresh array on every call, so the array handed to the options is never shared with
            // one from an earlier call.
            double[,] mat
                =
                new double[3, 3];

            try
            {
                lock (cmc)
                {
                    // Row 0 takes X1 to X3, row 1 Y1 to Y3 and row 2 Z1 to Z3, mirroring the
                    // getter so the layout round-trips.
                    mat[0, 0]
                        =
                        matrix.X1;

                    mat[0, 1]
                        =
                        matrix.X2;

                    mat[0, 2]
                        =
                        matrix.X3;

                    mat[1, 0]
                        =
                        matrix.Y1;

                    mat[1, 1]
                        =
                        matrix.Y2;

                    mat[1, 2]
                        =
                        matrix.Y3;

                    mat[2, 0]
                        =
                        matrix.Z1;

                    mat[2, 1]
                        =
                        matrix.Z2;

                    mat[2, 2]
                        =
                        matrix.Z3;

                    // Assigned once, after all nine elements are filled, so this method never
                    // hands a half-filled array to the options.
                    cmc.Options.Probe.CalibrationMatrix
                        =
                        mat;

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
        /// Reports the probe's home offsets as the zero deflection offset, with X going to P, Y to
        /// Q and Z to R.
        /// </summary>
        public tResponse GetZeroDeflectionOffset(
            ref tDeflection offset)
        {
            
            tResponse response
                =
                new tResponse();

            bool ok = false;

            // Reset first, so a failed read gives a fresh tDeflection. Unlike GetActualDeflection,
            // fields are written straight into the caller's variable, so a throw on Y or Z leaves
            // P already set.
            offset
                =
                new tDeflection();

            try
            {
                lock (cmc)
                {
                    // If the stored offset is floating point, the int cast drops the fraction
                    // toward zero, so 2.7 becomes 2 and -2.7 becomes -2.
                    offset.P
                        =
                        (int)cmc.Options.Probe.HomeOffsetX;

                    offset.Q
                        =
                        (int)cmc.Options.Probe.HomeOffsetY;

                    offset.R
                        =
                        (int)cmc.Options.Probe.HomeOffsetZ;

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 3),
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
        /// Unlike the tDeflection getters, flag is not reset before the read, so if the read
        /// throws, the caller's variable keeps the value it came in with.
        /// </summary>
        public tResponse GetZeroDeflectionProbePointEnabled(
            ref bool flag)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    flag =
                        cmc.Options.Probe.ZeroDeflectionProbePoint;

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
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
        /// Writes the zero deflection probe point flag that GetZeroDeflectionProbePointEnabled
        /// reads back; a throw leaves the option as the setter left it and returns RC_ERROR.
        /// </summary>
        public tResponse SetZeroDeflectionProbePointEnabled(
            bool flag)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    cmc.Options.Probe.ZeroDeflectionProbePoint
                        =
                        flag;

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 5),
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
        /// Switches MeasuringEnabled in the probe options, a separate setting from the zero
        /// deflection probe point flag.
        /// </summary>
        public tResponse SetEnabled(bool flag)
        {
                        tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    cmc.Options.Probe.MeasuringEnabled
                        =
                        flag;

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
        /// Reads the probe's current per-axis deflection into a local tDeflection and assigns it to
        /// the caller only after all three axes are copied, so a failure leaves the caller's
        /// deflection exactly as passed in.
        /// </summary>
        public tResponse GetActualDeflection(
            ref tDeflection deflection)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    tDeflection df
                        =
                        new tDeflection();

                    // Same int cast as the zero deflection offset: a fractional reading, if the
                    // stored value carries one, is truncated toward zero.
                    df.P
                        =
                        (int)cmc.Options.Probe.ActualDeflectionX;

                    df.Q
                        =
                        (int)cmc.Options.Probe.ActualDeflectionY;

                    df.R
                        =
                        (int)cmc.Options.Probe.ActualDeflectionZ;

                    // Assigned last, after all three casts have succeeded.
                    deflection
                        =
                        df;

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 5),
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
        /// Reads DesiredDeflection from the scan mode settings, not from the probe options. Unlike
        /// the tDeflection getters, the value is passed on without an int cast.
        /// </summary>
        public tResponse GetDesiredDeflection(
            ref double deflection)
        {
            
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    // If the read throws, deflection keeps the caller's value, since it is not
                    // cleared beforehand.
                    deflection =
                        cmc.Modes.Scan.DesiredDeflection;

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 5),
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
        /// Writes the value unchanged to the scan mode settings, the same place
        /// GetDesiredDeflection reads, so neither side rounds it here.
        /// </summary>
        public tResponse SetDesiredDeflection(
            double deflection)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    cmc.Modes.Scan.DesiredDeflection =
                        deflection;

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 5),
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
        /// Follows GetActualDeflection: the three maximum deflections are gathered in a local
        /// tDeflection, each cast to int, and handed to the caller only after all succeed.
        /// </summary>
        public tResponse GetMaximumDeflection(
            ref tDeflection deflection)
        {
            
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    tDeflection df
                        =
                        new tDeflection();

                    df.P
                        =
                        (int)cmc.Options.Probe.MaximumDeflectionX;
                    
                    df.Q
                        =
                        (int)cmc.Options.Probe.MaximumDeflectionY;
                    
                    df.R
                        =
                        (int)cmc.Options.Probe.MaximumDeflectionZ;

                    deflection
                        =
                        df;

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 5),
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
        /// Writes P, Q and R to the X, Y and Z maximum deflections one at a time; if a later
        /// assignment throws, the earlier axes keep their new values, so after RC_ERROR the stored
        /// maximum may mix old and new axes.
        /// </summary>
        public tResponse SetMaximumDeflection(
            tDeflection deflection)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    cmc.Options.Probe.MaximumDeflectionX =
                        deflection.P;

                    cmc.Options.Probe.MaximumDeflectionY =
                        deflection.Q;

                    cmc.Options.Probe.MaximumDeflectionZ =
                        deflection.R;

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {

                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 5),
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
        /// Returns the minimum deflection for measuring as stored, fraction included.
        /// </summary>
        public tResponse GetMinimumDeflectionForMeas(
            ref double deflection)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    // As with the desired deflection, the caller's value survives a failed read
                    // because it is not cleared first.
                    deflection =
                        cmc.Options.Probe.MinimumDeflectionMes;

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 5),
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
        /// Stores the minimum deflection for measuring without rounding.
        /// </summary>
        public tResponse SetMinimumDeflectionForMeas(
            double deflection)
        {
            tResponse response
                =
                new tResponse();

            bool ok = false;

            try
            {
                lock (cmc)
                {
                    cmc.Options.Probe.MinimumDeflectionMes =
                        deflection;
                    

                    ok = true;
                }
            }
            catch (System.Exception ex)
            {
                Trace.TraceEvent(
                            GetType().FullName,
                            version,
                            TraceEventType.Error,
                            (baseId + 5),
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
