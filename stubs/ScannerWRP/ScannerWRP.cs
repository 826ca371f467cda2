// Stand-in for the native line scanner wrapper (ScannerWRP) that 031's Scanner calls. No line
// scanner is attached here: every call answers NO_DEVICE and leaves its out values as they are.
using System;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Driver
{
    /// <summary>
    /// Every member returns a fixed value and reads none of its arguments: CreateInstance gives
    /// IntPtr.Zero, IsInErrorState gives true, IsDataAcquisitionStarted gives false,
    /// DestroyInstance does nothing, and each other method returns NO_DEVICE.
    /// </summary>
    public static class ScannerWRP
    {
        public const int NO_DEVICE = -1;

        public static IntPtr CreateInstance() { return IntPtr.Zero; }
        public static void DestroyInstance(IntPtr p) { }
        public static int SetAMSNetID(IntPtr p, string val) { return NO_DEVICE; }
        public static int Connect(IntPtr p, int numberOfRetries) { return NO_DEVICE; }
        public static int Disconnect(IntPtr p) { return NO_DEVICE; }
        public static bool IsInErrorState(IntPtr p) { return true; }
        public static int ResetErrorState(IntPtr p) { return NO_DEVICE; }
        public static int SetSyncType(IntPtr p, EStdSyncType type) { return NO_DEVICE; }
        public static int SetSyncClock(IntPtr p, short freq) { return NO_DEVICE; }
        public static int GetSyncClock(IntPtr p, ref short freq) { return NO_DEVICE; }
        public static int SetScannerROI(IntPtr p, short widthFactor, short heightLow, short heightRange) { return NO_DEVICE; }
        public static int GetScannerROI(IntPtr p, ref short widthFactor, ref short heightLow, ref short heightRange) { return NO_DEVICE; }
        public static int SetClockInterface(IntPtr p, ESyncInterfaces t) { return NO_DEVICE; }
        public static int GetClockInterface(IntPtr p, ref ESyncInterfaces t) { return NO_DEVICE; }
        public static int SetTriggerInInterface(IntPtr p, ESyncInterfaces t) { return NO_DEVICE; }
        public static int GetTriggerInInterface(IntPtr p, ref ESyncInterfaces t) { return NO_DEVICE; }
        public static int SetTriggerOutInterface(IntPtr p, ESyncInterfaces t) { return NO_DEVICE; }
        public static int GetTriggerOutInterface(IntPtr p, ref ESyncInterfaces t) { return NO_DEVICE; }
        public static int SetClockMode(IntPtr p, ESyncClockModes m) { return NO_DEVICE; }
        public static int GetClockMode(IntPtr p, ref ESyncClockModes m) { return NO_DEVICE; }
        public static int SetTimeStampAtRising(IntPtr p, bool isRising) { return NO_DEVICE; }
        public static int GetTimeStampAtRising(IntPtr p, ref bool isRising) { return NO_DEVICE; }
        public static int SetTriggerOutAtRising(IntPtr p, bool isRising) { return NO_DEVICE; }
        public static int GetTriggerOutAtRising(IntPtr p, ref bool isRising) { return NO_DEVICE; }
        public static int GetParameter(IntPtr p, EParam param, ref int val) { return NO_DEVICE; }
        public static int GetParameter(IntPtr p, EParam param, ref double val) { return NO_DEVICE; }
        public static int GetParameter(IntPtr p, EParam param, ref string val, ref int bufferSize) { return NO_DEVICE; }
        public static int SetParameter(IntPtr p, EParam param, int val) { return NO_DEVICE; }
        public static int SetParameter(IntPtr p, EParam param, double val) { return NO_DEVICE; }
        public static int GetTriggersStates(IntPtr p, ref bool triggersEnabled, ref bool swTriggerActive, ref bool hwTriggerActive, ref bool active) { return NO_DEVICE; }
        public static int SetTriggersEnabled(IntPtr p, bool enable) { return NO_DEVICE; }
        public static int SetSWTrigger(IntPtr p, bool enable) { return NO_DEVICE; }
        public static int StartDataAcquisition(IntPtr p) { return NO_DEVICE; }
        public static int StopDataAcquisition(IntPtr p) { return NO_DEVICE; }
        public static bool IsDataAcquisitionStarted(IntPtr p) { return false; }
        public static int Get2DData(IntPtr p, ref tLineScanPoint[] lines, int maxNumLines, ref int numLines, int maxNumPoints, ref int numPoints, ref int fifoCount, double comdelayTime) { return NO_DEVICE; }
        public static int ClearBuffer(IntPtr p) { return NO_DEVICE; }
        public static int GetLaserIntensity(IntPtr p, ref int intensity) { return NO_DEVICE; }
        public static int SetLaserIntensity(IntPtr p, byte intensity) { return NO_DEVICE; }
        public static int SetQualityFilterType(IntPtr p, EQualityFilterType t) { return NO_DEVICE; }
        public static int GetQualityFilterType(IntPtr p, ref EQualityFilterType t) { return NO_DEVICE; }
    }
}
