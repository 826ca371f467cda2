/*
 * Wraps a Cmc device and gives every instance one lazily created Scanner held in a static field.
 * Scanner calls return integer status codes. SCANNER_CHECK_RETURN turns each code into a bool,
 * traces any non-zero code and clears the scanner's error state. SetDefaultScannerSettings sends a
 * fixed list of sync, exposure, region, laser, interface and filter settings through that shared
 * scanner and checks each result in turn.
 */
using System;
using Vallerix.Diagnostics;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Reflection;


namespace Vallerix.Cmm.Driver
{
		[ComVisible(false)]
	public class CmcHelper
	{
		protected static string source = Assembly.GetExecutingAssembly().GetName().Name;
		protected static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
		/// <summary>
		/// Event id passed with every trace entry written here.
		/// </summary>
		private static int baseId = 100000;

		private Vallerix.Cmm.Driver.Devices.Cmc _cmc;
		/// <summary>
		/// Static, so every CmcHelper uses the same scanner.
		/// </summary>
		private static Scanner _scanner;

		public CmcHelper(Vallerix.Cmm.Driver.Devices.Cmc cmc)
		{
			_cmc = cmc;
		}

		protected Vallerix.Cmm.Driver.Devices.Cmc cmc
		{
			get { return _cmc; }
		}

		public static Scanner scanner
		{

			get
			{
				// If the constructor throws, the exception is traced and null is returned. The
				// next read tries to construct the scanner again.
				try
				{
					if (_scanner == null)
					{
						_scanner = new Scanner();
					}

				}
				catch (Exception ex)
				{
					Vallerix.Diagnostics.Trace.TraceEvent(typeof(Scanner).FullName, version, TraceEventType.Error, baseId, ex.ToString());
				}
				return _scanner;
			}


		}

		/// <summary>
		/// Only 0 yields true. For example, -3 is traced as a scanner error and 5 as a scanner
		/// warning, and both return false.
		/// </summary>
		public static bool SCANNER_CHECK_RETURN(Scanner m_scanner, string name, int val)
		{
			bool ret;
			int i = 0;
			i = val;


			if (i < 0)
			{
				Vallerix.Diagnostics.Trace.TraceEvent(typeof(Cmc).FullName, version, TraceEventType.Error, baseId, "SCANNER ERROR: {0:s} {1:d}", name, i);
				ret = false;
			}
			else if (i > 0)
			{
				Vallerix.Diagnostics.Trace.TraceEvent(typeof(Cmc).FullName, version, TraceEventType.Error, baseId, "SCANNER WARNING: {0:s} {1:d}", name, i);
				ret = false;
			}
			else
			{
				ret = true;
			}
			// Runs for every code, including 0, so any error state left on the scanner is cleared.
			if (m_scanner.IsInErrorState())
			{
				m_scanner.ResetErrorState();
			}
			return ret;
		}

	
		public void SetDefaultScannerSettings()
		{
			// The returned bools are ignored, so a failed setting is only traced and the later
			// settings are still applied.
			SCANNER_CHECK_RETURN(scanner, "LS.SetSyncType", scanner.SetSyncType(Vallerix.Cmm.Driver.Interface.v400.EStdSyncType.eSyncTypeContinuousClock));
			SCANNER_CHECK_RETURN(scanner, "LS.SetSyncClock", scanner.SetSyncClock(100));
			SCANNER_CHECK_RETURN(scanner, "LS.SetTimeStampAtRising", scanner.SetTimeStampAtRising(true));
			SCANNER_CHECK_RETURN(scanner, "LS.SetParameter EPar_ExposureTime", scanner.SetParameter(Vallerix.Cmm.Driver.Interface.v400.EParam.EPar_ExposureTime, 2.0));
			SCANNER_CHECK_RETURN(scanner, "LS.SetParameter EPar_LinLogMode", scanner.SetParameter(Vallerix.Cmm.Driver.Interface.v400.EParam.EPar_LinLogMode, 3));
			SCANNER_CHECK_RETURN(scanner, "LS.SetScannerROI", scanner.SetScannerROI(0, 0, 1024));
			SCANNER_CHECK_RETURN(scanner, "LS.SetLaserIntensity", scanner.SetLaserIntensity(100));
			SCANNER_CHECK_RETURN(scanner, "LS.SetClockInterface", scanner.SetClockInterface(Vallerix.Cmm.Driver.Interface.v400.ESyncInterfaces.eSyncLineDiff));
			SCANNER_CHECK_RETURN(scanner, "LS.SetTriggerInInterface", scanner.SetTriggerInInterface(Vallerix.Cmm.Driver.Interface.v400.ESyncInterfaces.eSyncLineLogic));
			SCANNER_CHECK_RETURN(scanner, "LS.SetTriggerOutInterface", scanner.SetTriggerOutInterface(Vallerix.Cmm.Driver.Interface.v400.ESyncInterfaces.eSyncLineOC));
			// Set directly, with no status code to check.
			scanner.DelayTime = 1.0;
			SCANNER_CHECK_RETURN(scanner, "LS.SetQualityFilterType", scanner.SetQualityFilterType(Vallerix.Cmm.Driver.Interface.v400.EQualityFilterType.EQualityFilterWeak));
		}
	}
}
