/*
 * Exposes five probe-response scan settings as double properties that read and write the matching
 * ProbeResponseScan_ members of cmc.Modes.Scan. Each access holds a lock on the cmc object, so
 * readers and writers on other threads take turns. Values pass through unchanged, with no
 * conversion or range check in this class.
 */
using Vallerix.Diagnostics;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.ScanPar.ProbeResponseScan
{
  class ProbeResponseScan : Property
  {
    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="cmc"></param>
    public ProbeResponseScan( Vallerix.Cmm.Driver.Devices.Cmc cmc ) : base( cmc ) { }

    public double ProbePointsOnOutMove
    {
      get
      {
        // Set inside the lock and returned after it, so the lock is held only for the single read.
        double result = 0.0;

        lock ( cmc )
          result = cmc.Modes.Scan.ProbeResponseScan_PointsOnOutMove;

        return result;
      }
      set
      {
        lock ( cmc )
          cmc.Modes.Scan.ProbeResponseScan_PointsOnOutMove = value;
      }
    }

    public double MoveInnerLimit
    {
      get
      {
        double result = 0.0;
        lock ( cmc )
          result = cmc.Modes.Scan.ProbeResponseScan_MoveInnerLimit;
        return result;
      }
      // The value is passed on as given; nothing here checks that the inner, stop and outer limits
      // are in any particular order.
      set { lock ( cmc ) { cmc.Modes.Scan.ProbeResponseScan_MoveInnerLimit = value; } }
    }

    public double MoveStopLimit
    {
      get
      {
        double result = 0.0;
        lock ( cmc )
          result = cmc.Modes.Scan.ProbeResponseScan_MoveStopLimit;
        return result;
      }
      set { lock ( cmc ) { cmc.Modes.Scan.ProbeResponseScan_MoveStopLimit = value; } }
    }

    public double MoveOuterLimitInward
    {
      get
      {
        double result = 0.0;
        lock ( cmc )
          result = cmc.Modes.Scan.ProbeResponseScan_MoveOuterLimitInward;
        return result;
      }
      set { lock ( cmc ) { cmc.Modes.Scan.ProbeResponseScan_MoveOuterLimitInward = value; } }
    }

    public double MoveOuterLimitOutward
    {
      get
      {
        double result = 0.0;
        lock ( cmc )
          result = cmc.Modes.Scan.ProbeResponseScan_MoveOuterLimitOutward;
        return result;
      }
      set { lock ( cmc ) { cmc.Modes.Scan.ProbeResponseScan_MoveOuterLimitOutward = value; } }
    }
  }
}
