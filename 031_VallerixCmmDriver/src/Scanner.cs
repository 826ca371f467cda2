/*
 * Wraps one native scanner instance, created through ScannerWRP.CreateInstance when the object is
 * built and destroyed by the finalizer. Every other method passes the held handle to the matching
 * ScannerWRP function and returns that function's int status unchanged. The two quality-filter
 * calls are the exception and return 0. DelayTime is kept on the managed side only. It reaches the
 * device only when a caller hands it to Get2DData, as Optical does.
 */
using System;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Driver
{
    public class Scanner
    {
        /// <summary>
        /// Scanner channels; the number is what Connect is given.
        /// </summary>
        public enum Channel
        {
            Axis1 = 1
        }

        /// <summary>
        /// Opaque handle from the wrapper; every method passes it as the first argument, and the
        /// finalizer clears it to IntPtr.Zero after destroying it.
        /// </summary>
        private IntPtr pInstance;
		/// <summary>
		/// Starts at 0.0 and is never sent to the native instance by this class except as the delay
		/// argument a caller chooses for Get2DData.
		/// </summary>
		private double _delayTime = 0.0;

        public Scanner()
        {
            // The handle is obtained only here and nothing else in the class replaces it, so all
            // calls on one object share one native instance.
            pInstance = ScannerWRP.CreateInstance();
        }

        public double DelayTime
        {
            get { return _delayTime; }
            set { _delayTime = value; }
        }

        public int SetAMSNetID(string val)
        {
            return ScannerWRP.SetAMSNetID(pInstance, val);           
        }
        /// <summary>
        /// Called with no argument it passes 1 as the retry count; the result is the wrapper's int
        /// status, not a bool.
        /// </summary>
        public int Connect(int numberOfRetries = 1)
        {
            return ScannerWRP.Connect(pInstance, numberOfRetries);
        }
        public bool IsInErrorState()
        {
            return ScannerWRP.IsInErrorState(pInstance);
        }
        public int ResetErrorState()
        {
            return ScannerWRP.ResetErrorState(pInstance);
        }

        public int SetSyncType(EStdSyncType type)
        {
            return ScannerWRP.SetSyncType(pInstance, type);
        }

        public int SetSyncClock(Int16 freq)
        {
            return ScannerWRP.SetSyncClock(pInstance, freq);
        }
        public int GetSyncClock(ref Int16 freq)
        {
            return ScannerWRP.GetSyncClock(pInstance, ref freq);
        }
        /// <summary>
        /// Called with no arguments it sends a width factor of 0, a low height of 0 and a height
        /// range of 1024.
        /// </summary>
        public int SetScannerROI(Int16 widthFactor = 0, Int16 heightLow = 0, Int16 heightRange = 1024)
        {
            return ScannerWRP.SetScannerROI(pInstance, widthFactor, heightLow, heightRange);
        }
        public int GetScannerROI( ref Int16 widthFactor, ref Int16 heightLow, ref Int16 heightRange)
        {
            return ScannerWRP.GetScannerROI(pInstance, ref widthFactor, ref heightLow, ref heightRange);
        }

        public int SetClockInterface(ESyncInterfaces clockType)
        {
            return ScannerWRP.SetClockInterface(pInstance, clockType);
        }
        public int GetClockInterface(ref  ESyncInterfaces clockType)
        {
            return ScannerWRP.GetClockInterface(pInstance, ref clockType);
        }

        public int SetTriggerInInterface(ESyncInterfaces triggerInType)
        {
            return ScannerWRP.SetTriggerInInterface(pInstance, triggerInType);
        }
        public int GetTriggerInInterface(ref ESyncInterfaces triggerInType)
        {
            return ScannerWRP.GetTriggerInInterface(pInstance, ref triggerInType);
        }

        public int SetTriggerOutInterface(ESyncInterfaces triggerOutType)
        {
            return ScannerWRP.SetTriggerOutInterface(pInstance, triggerOutType);
        }
        public int GetTriggerOutInterface(ref ESyncInterfaces triggerOutType)
        {
            return ScannerWRP.GetTriggerOutInterface(pInstance, ref triggerOutType);
        }

        public int SetClockMode(ESyncClockModes clockMode)
        {
            return ScannerWRP.SetClockMode(pInstance, clockMode);
        }
        public int GetClockMode(ref ESyncClockModes clockMode)
        {
            return ScannerWRP.GetClockMode(pInstance, ref clockMode);
        }

        public int SetTimeStampAtRising( bool isRising=true )
        {
            return ScannerWRP.SetTimeStampAtRising(pInstance, isRising);
        }
        public int GetTimeStampAtRising( ref bool isRising )
        {
            return ScannerWRP.GetTimeStampAtRising(pInstance, ref isRising);
        }

        public int SetTriggerOutAtRising( bool isRising = true )
        {
            return ScannerWRP.SetTriggerOutAtRising(pInstance, isRising);
        }
        public int GetTriggerOutAtRising(ref bool isRising)
        {
            return ScannerWRP.GetTriggerOutAtRising(pInstance, ref isRising);
        }

        /// <summary>
        /// The three GetParameter overloads pick the native call by the value's type; the string
        /// form also passes bufferSize by reference alongside the string.
        /// </summary>
        public int GetParameter(EParam param, ref int val)
        {
            return ScannerWRP.GetParameter(pInstance, param, ref val);
        }

        public int GetParameter(EParam param, ref double val)
        {
            return ScannerWRP.GetParameter(pInstance, param, ref val);
        }

        public int GetParameter(EParam param, ref string val, ref int bufferSize)
        {
            return ScannerWRP.GetParameter(pInstance, param, ref val, ref bufferSize);
        }

        /// <summary>
        /// Setters exist only for int and double values; there is no string form.
        /// </summary>
        public int SetParameter(EParam param, int val)
        {
            return ScannerWRP.SetParameter(pInstance, param, val );
        }

        public int SetParameter(EParam param, double val)
        {
            return ScannerWRP.SetParameter(pInstance, param, val );
        }

        /// <summary>
        /// All four flags come back from one wrapper call rather than separate queries.
        /// </summary>
        public int GetTriggersStates(ref bool triggersEnabled, ref bool SWTriggerActive, ref bool HWTriggerActive, ref bool active)
        {
            return ScannerWRP.GetTriggersStates(pInstance, ref triggersEnabled, ref SWTriggerActive, ref HWTriggerActive, ref active);
        }
        public int SetTriggersEnabled(bool enable)
        {
            return ScannerWRP.SetTriggersEnabled(pInstance, enable);
        }
        public int SetSWTrigger(bool enable)
        {
            return ScannerWRP.SetSWTrigger(pInstance, enable);
        }

        public int StartDataAcquisition()
		{
			return ScannerWRP.StartDataAcquisition(pInstance);
		}
		public int StopDataAcquisition()
		{
			return ScannerWRP.StopDataAcquisition(pInstance);
		}

		public bool IsDataAcquisitionStarted()
		{
			return ScannerWRP.IsDataAcquisitionStarted(pInstance);
        }

        /// <summary>
        /// The array arrives by value and is handed to the wrapper by reference. The line count,
        /// point count and fifo count come back through the ref ints, and comdelay_time is
        /// forwarded as given.
        /// </summary>
        public int Get2DData(tLineScanPoint[] linesExt, int maxNumLines, ref int numLines, int maxNumPoints, ref int numPoints, ref int fifoCount, double comdelay_time)
		{
			return ScannerWRP.Get2DData(pInstance, ref linesExt, maxNumLines, ref numLines, maxNumPoints, ref numPoints, ref fifoCount, comdelay_time );
		}

        public int ClearBuffer()
		{
            return ScannerWRP.ClearBuffer(pInstance);
        }

        public int GetLaserIntensity(ref int intensity)
        {
            return ScannerWRP.GetLaserIntensity(pInstance, ref intensity);            
        }

        public int SetLaserIntensity(byte intensity)
        {
            return ScannerWRP.SetLaserIntensity(pInstance, intensity);
        }

        public int Disconnect()
        {
            return ScannerWRP.Disconnect(pInstance);
        }

        /// <summary>
        /// Runs on the garbage collector's finalizer thread; the zero check and reset stop
        /// DestroyInstance from being called with an already cleared handle.
        /// </summary>
        ~Scanner()
        {
            if (pInstance != IntPtr.Zero)
                ScannerWRP.DestroyInstance(pInstance);
            pInstance = IntPtr.Zero;
        }

        public int SetQualityFilterType(EQualityFilterType filterType)
        {
            // The wrapper call's outcome is not inspected; the method returns 0 whatever that call
            // does.
            ScannerWRP.SetQualityFilterType(pInstance, filterType);
            return 0;
        }

        public int GetQualityFilterType(ref EQualityFilterType filterType)
        {
            // As with the setter, 0 is returned regardless; the filter type reaches the caller
            // only through the ref argument.
            ScannerWRP.GetQualityFilterType(pInstance, ref filterType);
            return 0;
        }
    }
}
