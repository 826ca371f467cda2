/*
 * Serves as the base for v400 driver properties: it keeps the Cmc given to the constructor for
 * subclasses, creates a Scanner on first use and keeps it per instance, and turns scanner return
 * codes into pass or fail with tracing. SetDefaultScannerSettings pushes a fixed sequence of
 * scanner settings through that check, where a failed step is traced but does not stop the steps
 * after it.
 */
using System;
using System.Diagnostics;

using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Diagnostics;
using Trace = Vallerix.Diagnostics.Trace;
using Exception = System.Exception;

namespace Vallerix.Cmm.Driver.v400
{
    public abstract class Property : Vallerix.Cmm.Server.Interface.Property
    {
        private Vallerix.Cmm.Driver.Devices.Cmc _cmc;
        private Scanner _scanner;
        public Property(Vallerix.Cmm.Driver.Devices.Cmc cmc)
        {
            _cmc = cmc;
        }
        protected Vallerix.Cmm.Driver.Devices.Cmc cmc
        {
            get
            {
                return _cmc;
            }
        }
        protected Scanner scanner
        {
            get
            {
                // If the Scanner constructor throws, the exception is traced and _scanner stays
                // null, so this getter returns null and the next access tries to create it again.
                try
                {
                    if (_scanner == null)
                    {
                        _scanner = new Scanner();
                    }
                }
                catch (Exception ex)
                {
                    Trace.TraceEvent(typeof(Scanner).FullName, version, TraceEventType.Error, baseId, ex.ToString());
                }
                return _scanner;
            }
        }
        /// <summary>
        /// Returns true only when val is 0; a negative val is traced as an error and a positive one
        /// as a warning, both returning false, e.g. name "LS.SetSyncClock" with val -2 traces
        /// "SCANNER ERROR: LS.SetSyncClock -2" and yields false.
        /// </summary>
        public bool SCANNER_CHECK_RETURN(Scanner m_scanner, string name, int val)
        {
            bool ok;
            int ret = 0;
            ret = val;
            if (ret < 0)
            {
                Trace.TraceEvent(typeof(Cmc).FullName, version, TraceEventType.Error, baseId, "SCANNER ERROR: {0:s} {1:d}", name, ret);
                ok = false;
            }
            else if (ret > 0)
            {
                Trace.TraceEvent(typeof(Cmc).FullName, version, TraceEventType.Error, baseId, "SCANNER WARNING: {0:s} {1:d}", name, ret);
                ok = false;
            }
            else
            {
                ok = true;
            }
            // The scanner's error state is cleared after every check, whatever val was, so
            // m_scanner must not be null.
            if (m_scanner.IsInErrorState())
            {
                m_scanner.ResetErrorState();
            }
            return ok;
        }
        public void SetDefaultScannerSettings()
        {
            // Each scanner access goes through the lazy getter, so this first line creates the
            // Scanner; the bool results of all checks are discarded.
            SCANNER_CHECK_RETURN(scanner, "LS.SetSyncType", scanner.SetSyncType(EStdSyncType.eSyncTypeContinuousClock));
            SCANNER_CHECK_RETURN(scanner, "LS.SetSyncClock", scanner.SetSyncClock(100));
            SCANNER_CHECK_RETURN(scanner, "LS.SetTimeStampAtRising", scanner.SetTimeStampAtRising(true));
            SCANNER_CHECK_RETURN(scanner, "LS.SetParameter EPar_ExposureTime", scanner.SetParameter(EParam.EPar_ExposureTime, 2.000000e+000));
            SCANNER_CHECK_RETURN(scanner, "LS.SetParameter EPar_LinLogMode", scanner.SetParameter(EParam.EPar_LinLogMode, 3));
            SCANNER_CHECK_RETURN(scanner, "LS.SetScannerROI", scanner.SetScannerROI(0, 0, 1024));
            SCANNER_CHECK_RETURN(scanner, "LS.SetLaserIntensity", scanner.SetLaserIntensity(100));
            SCANNER_CHECK_RETURN(scanner, "LS.SetClockInterface", scanner.SetClockInterface(ESyncInterfaces.eSyncLineDiff));
            SCANNER_CHECK_RETURN(scanner, "LS.SetTriggerInInterface", scanner.SetTriggerInInterface(ESyncInterfaces.eSyncLineLogic));
            SCANNER_CHECK_RETURN(scanner, "LS.SetTriggerOutInterface", scanner.SetTriggerOutInterface(ESyncInterfaces.eSyncLineOC));
            // DelayTime is a plain property assignment with no return code, so it is the one step
            // not passed through SCANNER_CHECK_RETURN.
            scanner.DelayTime = 1.000000e+000;
            SCANNER_CHECK_RETURN(scanner, "LS.SetQualityFilterType", scanner.SetQualityFilterType(EQualityFilterType.EQualityFilterWeak));
        }
    }
}
