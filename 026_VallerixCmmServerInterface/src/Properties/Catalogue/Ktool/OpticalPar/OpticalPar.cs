/*
 * Holds optical scanner acquisition settings as plain get/set pairs, each starting from the
 * default in its field initializer. No setter checks ranges, so values outside the noted 0/1
 * choices are stored as given.
 */
using Vallerix.Cmm.Server.Interface.Properties;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.OpticalPar
{
	public class OpticalPar : Property
	{
		private double _exposuretime = 2.0;
		private double _delaytime = 1.0;
		private int _laserintensity = 100;		
		private int _linlogmode = 3;
		private int _scannerroi = 0; //: 0 Disable 1: Enable
		private int _qualityfiltertype = 0; //: 0 Disable 1: filter by quality
		/// <summary>
		/// SyncType has no initializer and starts at 0.
		/// </summary>
		private int _synctype;
		private double _syncclock = 100;   		
    /// <summary>
    /// TimeStampAtRising is kept as an int flag rather than as a bool.
    /// </summary>
    private int _timestampatrising = 1; // 0 = false, 1 = true				
	   	    		
		public OpticalPar() 
		{
		}

		public double ExposureTime {
			get { return _exposuretime; }
			set { _exposuretime = value; }
		}

		public double DelayTime {
			get { return _delaytime; }
			set { _delaytime = value;	}
		}
		
		public int LaserIntensity {
			get { return _laserintensity; }
			set { _laserintensity = value;	}
		}
		
		public int LinLogMode {
			get { return _linlogmode; }
			set { _linlogmode = value;	}
		}
		
		public int ScannerROI {
			get { return _scannerroi; }
			set { _scannerroi = value;	}
		}

    public int QualityFilterType
    {
      get { return _qualityfiltertype; }
      set { _qualityfiltertype = value; }
    }

		public int SyncType {
			get { return _synctype; }
			set { _synctype = value;	}
		}
		
		public double SyncClock {
			get { return _syncclock; }
			set { _syncclock = value;	}
		}

		public int TimeStampAtRising
		{
			get { return _timestampatrising; }
			set { _timestampatrising = value; }
		}

    /// <summary>
    /// These fields are declared after the properties but, as field initializers, they still get
    /// their defaults before any constructor body runs.
    /// </summary>
    private int _clockinterface = -4;    // -4 LEMO clock in
    /// <summary>
    /// The trigger-in and trigger-out interfaces are held as raw int codes and passed through
    /// unchanged.
    /// </summary>
    private int _triggerininterface = 0x04;
    private int _triggeroutinterface = 0x02;

    public int ClockInterface {
      get
      {
        return _clockinterface;
      }
      set
      {
        _clockinterface = value;
      }
    }

    public int TriggerInInterface
    {
      get
      {
        return _triggerininterface;
      }
      set
      {
        _triggerininterface = value;
      }
    }

    public int TriggerOutInterface {
      get
      {
        return _triggeroutinterface;
      }
      set
      {
        _triggeroutinterface = value;
      }
    }   
	}
}
