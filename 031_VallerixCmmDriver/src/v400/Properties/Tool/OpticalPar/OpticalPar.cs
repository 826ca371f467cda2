/*
 * Exposes optical scanner settings as double-valued properties, each getter and setter forwarding
 * to one call on the inherited scanner object while holding a lock on it, so that concurrent
 * accesses on the same scanner run one at a time. Integer, short, boolean and enum values from the
 * scanner are widened to double on read and cast back on write. Most setters and several getters
 * pass the scanner's return code, together with a text label, to SCANNER_CHECK_RETURN. The
 * LaserIntensity and ScannerROI setters also catch any exception and write it to the trace instead
 * of letting it reach the caller.
 */
using System;

using Vallerix.Diagnostics;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Driver.Interface.v400;
using Exception = System.Exception;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.OpticalPar
{
  class OpticalPar : Property
  {
    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="cmc"></param>
    public OpticalPar( Vallerix.Cmm.Driver.Devices.Cmc cmc ) : base( cmc ) { }

    public double ExposureTime
    {
      get
      {
        // Starts at 0 and is filled through the ref argument of GetParameter.
        Double result = 0;

        lock ( scanner )
          scanner.GetParameter( EParam.EPar_ExposureTime, ref result );

        return result;
      }
      set
      {
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.SetParameter EPar_ExposureTime", scanner.SetParameter( EParam.EPar_ExposureTime, value ) );
      }
    }

    public double DelayTime
    {
      get
      {
        Double result = 0;

        // DelayTime is read and written as a plain scanner property, so there is no return code to
        // pass on.
        lock ( scanner )
          result = scanner.DelayTime;

        return result;
      }
      set
      {
        lock ( scanner )
          scanner.DelayTime = value;
      }
    }

    public double LaserIntensity
    {
      get
      {
        // The intensity arrives as an int and is widened to double, so reads are always whole
        // numbers.
        int result = 0;

        lock ( scanner )
          scanner.GetLaserIntensity( ref result );

        return result;
      }
      set
      {
        lock ( scanner )
        {
          try
          {
            // Convert.ToByte rounds to the nearest integer with ties going to even (127.5 becomes
            // 128, 126.5 becomes 126) and throws OverflowException outside 0 to 255, for example
            // for 300 or -1; the catch below receives that exception.
            byte intensity = Convert.ToByte( value );
            SCANNER_CHECK_RETURN( scanner, "LS.SetLaserIntensity", scanner.SetLaserIntensity( intensity ) );
          }
          catch ( Exception exception )
          {
            // The failure is only traced, with event id baseId + 5, and the setter returns
            // normally. For an out-of-range value the scanner is never called.
            Trace.TraceEvent( this.GetType().FullName, version, System.Diagnostics.TraceEventType.Error, baseId + 5, exception.ToString() );
          }
        }
      }
    }

    public double LinLogMode
    {
      get
      {
        int result = 0;

        lock ( scanner )
          scanner.GetParameter( EParam.EPar_LinLogMode, ref result );

        return result;
      }
      set
      {
        // (int)value truncates toward zero, so 2.9 sets mode 2 and -0.5 sets mode 0.
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.SetParameter EPar_LinLogMode", scanner.SetParameter( EParam.EPar_LinLogMode, (int)value ) );
      }
    }

    public double ScannerROI
    {
      get
      {
        short left = 0, right = 0, height = 0;
        lock ( scanner )
          scanner.GetScannerROI( ref left, ref right, ref height );

        // Only left is returned; right and height are read but discarded.
        return (double)left;
      }
      set
      {
        lock ( scanner )
        {
          try
          {
            // The value becomes the first argument through a (short) cast that drops the fraction
            // (12.7 gives 12). The other two arguments are always 0 and 1024, whatever the scanner
            // held before.
            SCANNER_CHECK_RETURN( scanner, "LS.SetScannerROI", scanner.SetScannerROI( (short)value, 0, 1024 ) );
          }
          catch ( Exception exception )
          {
            Trace.TraceEvent( this.GetType().FullName, version, System.Diagnostics.TraceEventType.Error, baseId + 5, exception.ToString() );
          }
        }
      }
    }

    public double QualityFilterType
    {
      get
      {
        // Standard is what gets returned if the scanner call does not write the ref argument.
        EQualityFilterType quality = EQualityFilterType.EQualityFilterStandard;

        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.GetQualityFilterType", scanner.GetQualityFilterType( ref quality ) );

        return (int)quality;
      }
      set
      {
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.SetQualityFilterType", scanner.SetQualityFilterType( (EQualityFilterType)(int)value ) );
      }
    }

    public double SyncType
    {
      get
      {
        // No lock is taken and the scanner is not queried, so every read returns -1, whatever was
        // last set.
        int result = -1;
        // Es gibt keine GetSyncType Methoden
        return result;
      }
      set
      {
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.SetSyncType", scanner.SetSyncType( (EStdSyncType)(int)value ) );
      }
    }

    public double SyncClock
    {
      get
      {
        short clock = 0;

        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.GetSyncClock", scanner.GetSyncClock( ref clock ) );

        return (double)clock;
      }
      set
      {
        // The (short) cast drops the fraction, so 40.9 sends 40.
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.SetSyncClock", scanner.SetSyncClock( (short)value ) );
      }
    }

    public double TimeStampAtRising
    {
      get
      {
        bool result = false;

        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.GetTimeStampAtRising", scanner.GetTimeStampAtRising( ref result ) );

        // true maps to 1 and false maps to 0, matching the encoding the setter expects.
        return result ? 1 : 0;
      }
      set
      {
        // Only exactly 1 gives true; 0, 0.5 and 2 all give false.
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.SetTimeStampAtRising", scanner.SetTimeStampAtRising( value == 1 ) );
      }
    }

    public double ClockInterface
    {
      get
      {
        // new ESyncInterfaces() is the enum's zero value, which is returned if the scanner leaves
        // the ref argument untouched.
        ESyncInterfaces val = new ESyncInterfaces();
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.GetClockInterface", scanner.GetClockInterface( ref val ) );
        return (int)val;
      }
      set
      {
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.SetClockInterface", scanner.SetClockInterface( (ESyncInterfaces)(int)value ) );
      }
    }

    public double TriggerInInterface
    {
      get
      {
        ESyncInterfaces val = new ESyncInterfaces();
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.GetClockInterface", scanner.GetTriggerInInterface( ref val ) );

        return (int)val;
      }
      set
      {
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.SetClockInterface", scanner.SetTriggerInInterface( (ESyncInterfaces)(int)value ) );
      }
    }

    public double TriggerOutInterface
    {
      get
      {
        ESyncInterfaces val = new ESyncInterfaces();
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.GetTriggerOutInterface", scanner.GetTriggerOutInterface( ref val ) );
        return (int)val;
      }
      set
      {
        lock ( scanner )
          SCANNER_CHECK_RETURN( scanner, "LS.SetTriggerOutInterface", scanner.SetTriggerOutInterface( (ESyncInterfaces)(int)value ) );
      }
    }
  }
}
