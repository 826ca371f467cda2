/*
 * Connects a multi-axis laser device and an optional weather station to the calibration
 * application's laser-system interfaces. A timer polls the device, copies its values into a frame,
 * and passes them through a receiver-to-machine matrix built from the orientation record and
 * preset, then raises LatestReadingUpdated. Weather-station readings go to the compensation policy
 * service, whose effective values set Edlen-corrected wavelengths and a material expansion factor
 * on the device. Each frame the device post-processes goes through the same transform into one
 * trigger detector, and the async trigger, overrun, movement and rewind waits complete against it.
 * When the device or station is replaced, handlers are moved to the new one, and axis-change
 * events rebuild the matrix and the channel list.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Globalization;
	using System.Threading;
	using System.Threading.Tasks;
	using System.Windows.Media.Media3D;
	using Meltazo.Calibration.Compensation;
	using Meltazo.Calibration.Devices;
	using Meltazo.Calibration.Devices.Infrastructure;
	using Meltazo.Calibration.Devices.XC;
	using Meltazo.Calibration.Devices.XM;
	using Meltazo.Calibration.Jalvifen.Api;
	using Meltazo.Calibration.Jalvifen.Infrastructure;
	using Meltazo.Calibration.Jalvifen.Services;
	using Meltazo.Calibration.Jalvifen.Properties;
	using Meltazo.Calibration.Sensors;
	using Microsoft.Practices.Prism.PubSubEvents;

	[System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling" )]
	public class XM60LaserSystem : IXM60LaserSystem, ILaserSystem, IMultiDeviceInfoProvider
	{
		/// <summary>
		/// Passed to the polling timer as both of its timing arguments in
		/// StartLatestReadingUpdatedTimer.
		/// </summary>
		private const int UpdateInterval = 25;
		private const double standardTemperature = 20.0;
		/// <summary>
		/// Scales m_coefficientOfThermalExpansion in UpdateCompensation; with the default 11.7 the
		/// change per degree is 11.7e-6.
		/// </summary>
		private const double unitFactor = 1.0e-6;
		private IDeviceService<IXM60Device> m_xm60Service;
		private IXM60Device m_xm60;
		private IXCDevice m_weatherStation;
		private IDeviceService<IXCDevice> m_weatherStationService;
		/// <summary>
		/// Null until AveragingPeriod is set; kept so InitializeXM60 can push it onto a replacement
		/// device.
		/// </summary>
		private double? m_averagingPeriod;
		private IXM60TriggerDetector m_triggerDetector;
		/// <summary>
		/// Last valid value seen from each material temperature sensor. None of these is ever
		/// cleared, so a sensor that later reports invalid still adds its earlier value to the
		/// average.
		/// </summary>
		private double? m_lastValidMaterialTemperature1;
		private double? m_lastValidMaterialTemperature2;
		private double? m_lastValidMaterialTemperature3;
		/// <summary>
		/// Rows 1–3 hold the orientation's X, Y and Z vectors (CreateMatrices); the offset row
		/// holds preset times test vector (ApplyPresetToMatrix).
		/// </summary>
		private Matrix3D m_receiverToMachineMatrix;
		/// <summary>
		/// Raw snapshot from the last poll; the property getters read it, so their values change
		/// only on a poll or ApplyPreset.
		/// </summary>
		private XM60Frame m_latestFrame;
		/// <summary>
		/// Raw frame values captured by ApplyPreset and subtracted in TransformReadings; Datum
		/// resets them to zero.
		/// </summary>
		private Point3D m_presetTranslations;
		private Point3D m_presetRotations;
		private XM60Reading m_latestReading;
		private ITimer m_timer;
		/// <summary>
		/// Scalar along the test vector; ApplyPreset sets it, AdjustPreset adds to it and Datum
		/// zeros it.
		/// </summary>
		private double m_preset;
		private CompensationPolicyService m_compensationPolicyService;
		private OrientationRecord m_orientationRecord;
		/// <summary>
		/// 0 while idle and 1 while TimeToPoll runs; changed only through Interlocked calls.
		/// </summary>
		private int m_polling = 0;
		/// <summary>
		/// SelectedChannels and AvailableChannels both return this same instance, and
		/// PopulateChannels clears and refills it in place.
		/// </summary>
		private List<ChannelInformation> m_channels = new List<ChannelInformation>();
		private double m_coefficientOfThermalExpansion = 11.7;

		[System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Design", "CA1062:Validate arguments of public methods" )]
		public XM60LaserSystem( IDeviceService<IXM60Device> xm60Service, IDeviceService<IXCDevice> weatherStationService, ITimer timer, IEventAggregator eventAggregator, CompensationPolicyService compensationPolicyService )
		{
			Guard.ArgumentNotNull( xm60Service, "xm60service" );
			Guard.ArgumentNotNull(weatherStationService, "weatherStationService");
			Guard.ArgumentNotNull( compensationPolicyService, "compensationPolicyService" );
			Guard.ArgumentNotNull( timer, "timer" );
			Guard.ArgumentNotNull( eventAggregator, "eventAggregator" );

			m_timer = timer;
			m_latestFrame = new XM60Frame();
			// One detector serves the whole lifetime: HandlePostProcess feeds it and every trigger
			// method awaits it.
			m_triggerDetector = new XM60MultiTriggerDetector();

			m_compensationPolicyService = compensationPolicyService;

			m_xm60Service = xm60Service;
			m_xm60Service.CurrentChanged += this.XM60Service_CurrentChanged;
			eventAggregator.GetEvent<UpdateChannelsEvent>().Subscribe(this.HandleAxisChanged);
			eventAggregator.GetEvent<AxisUnderTestChangedEvent>().Subscribe(this.HandleSignDetectionCompleted);

			m_weatherStationService = weatherStationService;
			m_weatherStationService.CurrentChanged += this.WeatherStationService_CurrentChanged;
			// Picks up a station that is already present; later replacements arrive through
			// WeatherStationService_CurrentChanged. The UpdateCompensation call inside the hookup
			// returns early here because m_xm60 is only set in InitializeXM60.
			m_weatherStation = m_weatherStationService.Current;
			if (null != m_weatherStation)
			{
				this.HookupWeatherStationHandlers();
			}

			// Subscribe to compensation-related events.
			m_compensationPolicyService.CompensationUpdated += this.CompensationUpdated;

			// Setting the property builds the matrix rows; this must come before PopulateChannels,
			// which reads the same record's test vector.
			OrientationRecord = OrientationRecord.DefaultZOrientation;
			PopulateChannels( OrientationRecord.TestVector );

			// Runs last, so the device receives compensation values that the weather station has
			// already seeded.
			InitializeXM60();
		}

		/// <summary>
		/// Rebuilds the channel list from the current test vector; the axis argument is not used.
		/// </summary>
		private void HandleSignDetectionCompleted( string Axis)
		{
			PopulateChannels(OrientationRecord.TestVector);
		}

		private void CompensationUpdated( object sender, CompensationUpdatedEventArgs e )
		{
			UpdateCompensation();
		}

		public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged = delegate { };

		/// <summary>
		/// Returns 0.0 until a value is set. Setting stores the value even with no device, so
		/// InitializeXM60 can apply it later.
		/// </summary>
		public double AveragingPeriod
		{
			get
			{
				if (!m_averagingPeriod.HasValue)
				{
					return 0.0;
				}

				return m_averagingPeriod.Value;
			}

			set
			{
				m_averagingPeriod = value;
				if (null != m_xm60)
				{
					m_xm60.AveragingPeriod = value;
				}
			}
		}

		public double BatteryChargeRemaining
		{
			get { return m_latestFrame.BatteryLevel; }
		}

		public double StraightnessX
		{
			get { return m_latestFrame.StraightnessX; }
		}

		public double StraightnessY
		{
			get { return m_latestFrame.StraightnessY; }
		}

		public double Roll
		{
			get { return m_latestFrame.Roll; }
		}

		public double AbsolutePitch
		{
			get { return m_latestFrame.AbsolutePitch; }
		}

		public double AbsoluteYaw
		{
			get { return m_latestFrame.AbsoluteYaw; }
		}

		public double LaunchTemperature
		{
			get { return m_latestFrame.LaunchTemperature; }
		}

		public double ReceiverTemperature
		{
			get { return m_latestFrame.ReceiverTemperature; }
		}

		public MeasurementMode MeasurementMode
		{
			get { return MeasurementMode.MultiAxis; }
		}

		public bool IsMonitoringAmbientLight { get; private set; }

		/// <summary>
		/// Keeps IsMonitoringAmbientLight true while the device task runs; the continuation clears
		/// it whether the task completes, is cancelled or faults.
		/// </summary>
		public Task MonitorAmbientLight( CancellationToken token )
		{
			IsMonitoringAmbientLight = true;
			Task monitorTask = m_xm60.MonitorAmbientLight( token );

			monitorTask.ContinueWith( x => IsMonitoringAmbientLight = false );

			return monitorTask;
		}

		public double CalculateAmbientLightLevel()
		{
			return m_xm60.CalculateAmbientLightLevel();
		}

		/// <summary>
		/// Detaches from the old station before taking the new one so its events stop reaching this
		/// object; a null Current leaves no station hooked.
		/// </summary>
		private void WeatherStationService_CurrentChanged( object sender, EventArgs e )
		{
			if (m_weatherStation != null)
			{
				this.UnhookWeatherStationHandlers();
			}

			m_weatherStation = m_weatherStationService.Current;
			if (m_weatherStation != null)
			{
				this.HookupWeatherStationHandlers();
			}
		}

		private void UnhookWeatherStationHandlers()
		{
			m_weatherStation.ConnectionStatusChanged -= this.m_weatherStation_ConnectionChanged;
			m_weatherStation.SensorUpdated -= this.m_weatherStation_SensorUpdated;
		}

		/// <summary>
		/// Seeds the compensation policy with current readings right after subscribing, so
		/// compensation need not wait for the first SensorUpdated event.
		/// </summary>
		private void HookupWeatherStationHandlers()
		{
			m_weatherStation.ConnectionStatusChanged += this.m_weatherStation_ConnectionChanged;
			m_weatherStation.SensorUpdated += this.m_weatherStation_SensorUpdated;

			this.TakeInitialWeatherStationReadings();
			this.UpdateCompensation();
		}

		/// <summary>
		/// Each quantity is forwarded only when its reading is valid; an invalid one leaves the
		/// policy's previous actual value in place.
		/// </summary>
		private void TakeInitialWeatherStationReadings()
		{
			// Material temperature.
			double averageTemperature;
			if (this.TryCalculateAverageMaterialTemperature(out averageTemperature))
			{
				m_compensationPolicyService.ActualMaterialTemperature = averageTemperature;
			}

			// Air pressure.
			if (m_weatherStation.AirPressure.Valid)
			{
				m_compensationPolicyService.ActualAirPressure = m_weatherStation.AirPressure.ValueOf;
			}

			// Air temperature.
			if (m_weatherStation.AirTemperature.Valid)
			{
				m_compensationPolicyService.ActualAirTemperature = m_weatherStation.AirTemperature.ValueOf;
			}

			// Partial pressure of water vapor.
			if (m_weatherStation.PartialPressureOfWaterVapor.Valid)
			{
				m_compensationPolicyService.ActualPartialPressureOfWaterVapor = m_weatherStation.PartialPressureOfWaterVapor.ValueOf;
			}
		}

		/// <summary>
		/// Raises LowAccuracyOccurred for any status other than Ok, then sends the value by sensor
		/// name to the matching policy property. UpdateCompensation runs for every event, including
		/// unlisted sensor names.
		/// </summary>
		private void m_weatherStation_SensorUpdated( object sender, SensorUpdatedEventArgs e )
		{
			if (SensorStatus.Ok != e.Reading.SensorStatus)
			{
				string msg = string.Format( CultureInfo.CurrentCulture, Resources.Warning_SensorErrorDetected, m_weatherStation.Model, e.Reading.SensorStatus, e.SensorName );
				this.LowAccuracyOccurred( this, new WarningEventArgs( msg, e.SensorName ) );
			}

			// The first material temperature sensor may be reported as either
			// "MaterialTemperature" or "MaterialTemperature1". Handle both conventions:
			if (e.SensorName == "MaterialTemperature" ||
				e.SensorName == "MaterialTemperature1" ||
				e.SensorName == "MaterialTemperature2" ||
				e.SensorName == "MaterialTemperature3")
			{
				// Material temperature is re-averaged from all three cached sensors rather than
				// taken from this event's reading alone.
				double averageTemperature;
				if (this.TryCalculateAverageMaterialTemperature(out averageTemperature))
				{
					m_compensationPolicyService.ActualMaterialTemperature = averageTemperature;
				}
			}
			else if (e.SensorName == "AirPressure")
			{
				m_compensationPolicyService.ActualAirPressure = e.Reading.ValueOf;
			}
			else if (e.SensorName == "AirTemperature")
			{
				m_compensationPolicyService.ActualAirTemperature = e.Reading.ValueOf;
			}
			else if (e.SensorName == "PartialPressureOfWaterVapor")
			{
				m_compensationPolicyService.ActualPartialPressureOfWaterVapor = e.Reading.ValueOf;
			}

			this.UpdateCompensation();
		}

		/// <summary>
		/// Only Detached produces a warning; every other status change is ignored.
		/// </summary>
		private void m_weatherStation_ConnectionChanged( object sender, ConnectionStatusChangedEventArgs e )
		{
			if (ConnectionStatus.Detached == e.ConnectionStatus)
			{
				string msg = string.Format(CultureInfo.CurrentCulture, Resources.Warning_WeatherStationDetached, m_weatherStation.Model);
				this.LowAccuracyOccurred(this, new WarningEventArgs(msg, m_weatherStation.Model));
			}
		}

		/// <summary>
		/// Does nothing without a device. Turns each of the three vacuum wavelengths into an air
		/// wavelength with the Edlen calculation, using the policy's effective temperature,
		/// pressure and water-vapour pressure, then sets the expansion factor.
		/// </summary>
		private void UpdateCompensation()
		{
			if (null == m_xm60)
			{
				return;
			}

			double effectiveAirTemperature = m_compensationPolicyService.EffectiveAirTemperature;
			double effectiveAirPressure = m_compensationPolicyService.EffectiveAirPressure;
			double effectivePartialPressure = m_compensationPolicyService.EffectivePartialPressureOfWaterVapor;

			// Perform Edlen calculation.
			Edlen edlenA = new Edlen( m_xm60.VacuumWavelengths[0] * 1e6 );
			// Each wavelength is multiplied by 1e6 going into Edlen, and each result is divided by
			// 1e6 below, so the device gets values in its own scale.
			Edlen edlenB = new Edlen( m_xm60.VacuumWavelengths[1] * 1e6 );
			Edlen edlenC = new Edlen( m_xm60.VacuumWavelengths[2] * 1e6 );
			double lambdaA = edlenA.CalculateFromPartialPressure( effectiveAirTemperature, effectiveAirPressure, effectivePartialPressure );
			double lambdaB = edlenB.CalculateFromPartialPressure( effectiveAirTemperature, effectiveAirPressure, effectivePartialPressure );
			double lambdaC = edlenC.CalculateFromPartialPressure( effectiveAirTemperature, effectiveAirPressure, effectivePartialPressure );

			m_xm60.Lambdas = new XM60Lambdas
			{
				LambdaA = lambdaA / 1e6,
				LambdaB = lambdaB / 1e6,
				LambdaC = lambdaC / 1e6,
			};

			// Factor = 1 − CTE × (T − 20) × 1e-6. Example: CTE 11.7 and an effective material
			// temperature of 25 give 1 − 11.7 × 5 × 1e-6 = 0.9999415; at 20 the factor is exactly
			// 1.
			m_xm60.MaterialExpansionFactor = 1.0 - m_coefficientOfThermalExpansion * (m_compensationPolicyService.EffectiveMaterialTemperature - standardTemperature) * unitFactor;
		}

		private static bool IsInErrorStatus(SensorReading reading)
		{
			return reading.SensorStatus != SensorStatus.Ok;
		}

		/// <summary>
		/// Refreshes the cached last-valid values from the station if there is one, then averages
		/// whichever caches hold a value. Example: cached 20.0 and 21.0 with the third never valid
		/// gives 41.0 / 2 = 20.5.
		/// </summary>
		private bool TryCalculateAverageMaterialTemperature(out double averageTemperature)
		{
			if (null != m_weatherStation)
			{
				SensorReading reading = this.m_weatherStation.MaterialTemperature1;
				if (reading.Valid)
				{
					this.m_lastValidMaterialTemperature1 = reading.ValueOf;
				}

				reading = this.m_weatherStation.MaterialTemperature2;
				if (reading.Valid)
				{
					this.m_lastValidMaterialTemperature2 = reading.ValueOf;
				}

				reading = this.m_weatherStation.MaterialTemperature3;
				if (reading.Valid)
				{
					this.m_lastValidMaterialTemperature3 = reading.ValueOf;
				}
			}

			double sum = 0.0;
			int count = 0;

			if (m_lastValidMaterialTemperature1.HasValue)
			{
				sum += m_lastValidMaterialTemperature1.Value;
				count++;
			}

			if (m_lastValidMaterialTemperature2.HasValue)
			{
				sum += m_lastValidMaterialTemperature2.Value;
				count++;
			}

			if (m_lastValidMaterialTemperature3.HasValue)
			{
				sum += m_lastValidMaterialTemperature3.Value;
				count++;
			}

			// With no cached values this is 0.0 / 0 = NaN, so the method returns false and callers
			// leave the policy's material temperature unchanged.
			averageTemperature = sum / count;
			return !double.IsNaN(averageTemperature) && !double.IsInfinity(averageTemperature);
		}

		/// <summary>
		/// Stops polling and detaches from the outgoing device before InitializeXM60 replaces
		/// m_xm60.
		/// </summary>
		private void XM60Service_CurrentChanged( object sender, EventArgs e )
		{
			UnhookHandlers();

			InitializeXM60();
		}

		private void InitializeXM60()
		{
			// A null Current leaves m_xm60 null, and polling stays stopped after UnhookHandlers.
			m_xm60 = m_xm60Service.Current;

			if (null != m_xm60)
			{
				if (m_averagingPeriod.HasValue)
				{
					m_xm60.AveragingPeriod = m_averagingPeriod.Value;
				}

				// An empty serial number keeps the previous SerialNumber.
				if (!string.IsNullOrEmpty(m_xm60.SerialNumber))
				{
					this.SerialNumber = m_xm60.SerialNumber;
				}


				// Compensation is pushed before polling starts, so the first frames already use
				// corrected wavelengths.
				UpdateCompensation();
				StartLatestReadingUpdatedTimer();

				// Frames given to this callback go through HandlePostProcess into the trigger
				// detector, separately from the timer's snapshot.
				m_xm60.PostProcess = this.HandlePostProcess;

				ConnectionStatusChanged( this, new ConnectionStatusChangedEventArgs( ConnectionStatus ) );

				HookupHandlers();
			}
		}

		private void StartLatestReadingUpdatedTimer()
		{
			m_timer.Start( this.TimeToPoll, null, UpdateInterval, UpdateInterval );
		}

		/// <summary>
		/// A callback can start while an earlier one is still running. CompareExchange sets the
		/// flag from 0 to 1 and returns the old value, so a callback that sees 1 skips this tick.
		/// The finally block clears the flag even if a handler throws.
		/// </summary>
		private void TimeToPoll( object state )
		{
			if (1 == Interlocked.CompareExchange(ref m_polling, 1, 0))
			{
				return;
			}

			try
			{
				this.OnLatestReadingUpdated();
			}
			finally
			{
				Interlocked.Exchange( ref m_polling, 0 );
			}
		}

		private void HookupHandlers()
		{
			if (null != m_xm60)
			{
				m_xm60.ConnectionStatusChanged += this.XM60_ConnectionStatusChanged;
			}
		}

		private void XM60_ConnectionStatusChanged( object sender, ConnectionStatusChangedEventArgs e )
		{
			// Any status other than Connected tells the trigger detector the device is gone; the
			// status is then passed on to this object's subscribers unchanged.
			if (ConnectionStatus.Connected != e.ConnectionStatus)
			{
				m_triggerDetector.NotifyXM60Detached();
			}

			ConnectionStatusChanged( this, new ConnectionStatusChangedEventArgs( e.ConnectionStatus ) );
		}

		private void OnLatestReadingUpdated()
		{
			// The frame is replaced first and the reading derived from it, and only then is
			// LatestReadingUpdated raised, so handlers see a matching pair.
			m_latestFrame = CreateXM60Frame();
			m_latestReading = TransformReadings(m_latestFrame);
			LatestReadingUpdated( this, EventArgs.Empty );
		}

		/// <summary>
		/// Reads each device value once, so later property reads on this object all come from one
		/// poll.
		/// </summary>
		private XM60Frame CreateXM60Frame()
		{
			return new XM60Frame
			{
				Distance = m_xm60.Distance,
				StraightnessX = m_xm60.StraightnessX,
				StraightnessY = m_xm60.StraightnessY,
				Roll = m_xm60.Roll,
				Pitch = m_xm60.Pitch,
				Yaw = m_xm60.Yaw,
				Intensity = m_xm60.Intensity,
				IsSynchronized = m_xm60.IsSynchronized,
				LaunchStatus = m_xm60.LaunchStatus,
				ReceiverStatus = m_xm60.ReceiverStatus,
				SignalStrength = m_xm60.SignalStrength,
				BatteryLevel = m_xm60.BatteryLevel,
				AbsolutePitch = m_xm60.AbsolutePitch,
				AbsoluteYaw = m_xm60.AbsoluteYaw,
				LaunchTemperature = m_xm60.LaunchTemperature,
				ReceiverTemperature = m_xm60.ReceiverTemperature
			};
		}

		private void UnhookHandlers()
		{
			// Stops polling before detaching from the current device.
			m_timer.Stop();

			if (null != m_xm60)
			{
				m_xm60.ConnectionStatusChanged -= this.XM60_ConnectionStatusChanged;
			}
		}

		/// <summary>
		/// Subtracts the preset captures, then multiplies row vectors by the matrix. Translations
		/// use W = 1 so the offset row is added; rotations use W = 0 so they are only rotated.
		/// Example: with an identity 3×3 part, test vector (0, 0, 1), preset 0.1, captured distance
		/// 0.4 and frame distance 0.5, Tz = (0.5 − 0.4) + 0.1 = 0.2.
		/// </summary>
		private XM60Reading TransformReadings( XM60Frame frame )
		{
			Point4D receiverTranslations = new Point4D( frame.StraightnessX - m_presetTranslations.X, frame.StraightnessY - m_presetTranslations.Y, frame.Distance - m_presetTranslations.Z, 1.0 );

			Point4D receiverRotations = new Point4D( frame.Pitch - m_presetRotations.X, frame.Yaw - m_presetRotations.Y, frame.Roll - m_presetRotations.Z, 0.0 );

			Point4D tmp = Point4D.Multiply( receiverTranslations, m_receiverToMachineMatrix );
			Point4D rmp = Point4D.Multiply( receiverRotations, m_receiverToMachineMatrix );

			return new XM60Reading
			{
				Tx = tmp.X,
				Ty = tmp.Y,
				Tz = tmp.Z,
				Rx = rmp.X,
				Ry = rmp.Y,
				Rz = rmp.Z,
				LaunchStatus = frame.LaunchStatus,
				ReceiverStatus = frame.ReceiverStatus
			};
		}

		/// <summary>
		/// Setting recomputes compensation at once, so the device's expansion factor follows the
		/// new coefficient.
		/// </summary>
		public double CoefficientOfThermalExpansion
		{
			get
			{
				return m_coefficientOfThermalExpansion;
			}

			set
			{
				m_coefficientOfThermalExpansion = value;
				UpdateCompensation();
			}
		}

		/// <summary>
		/// NotInitialised when there is no device; otherwise the device's live status, not the
		/// polled frame.
		/// </summary>
		public ConnectionStatus ConnectionStatus
		{
			get
			{
				if (null == m_xm60)
				{
					return ConnectionStatus.NotInitialised;
				}

				return m_xm60.ConnectionStatus;
			}
		}

		public string SerialNumber { get; private set; }

		public LaunchStatus LaunchStatus
		{
			get
			{
				return m_latestFrame.LaunchStatus;
			}
		}

		public ReceiverStatus ReceiverStatus
		{
			get
			{
				return m_latestFrame.ReceiverStatus;
			}
		}

		public int SignalStrength
		{
			get
			{
				return m_latestFrame.SignalStrength;
			}
		}

		/// <summary>
		/// Reads the polled frame's launch status. The alarm mask used below is 0x906C, so for
		/// example a status of 8 (bit 3) fails. A disconnected device also fails.
		/// </summary>
		public bool IsLatestReadingValid
		{
			get
			{
				if (LaunchStatus.HasFlag( LaunchStatus.Busy ))
				{
					return false;
				}

				// Check LaunchStatus alarm bits 2, 3, 5, 6, 12 and 15.
				if (((int)LaunchStatus & ( 1 << 2 | 1 << 3 | 1 << 5 | 1 << 6 | 1 << 12 | 1 << 15)) != 0)
				{
					return false;
				}

				if (ConnectionStatus != ConnectionStatus.Connected)
				{
					return false;
				}

				return true;
			}
		}

		/// <summary>
		/// Stricter than IsLatestReadingValid: it also fails if the receiver status has any of bits
		/// 1, 15, 16, 18, 19 or 20 set (mask 0x1D8002).
		/// </summary>
		public bool IsReady
		{
			get
			{
				if (!IsLatestReadingValid)
				{
					return false;
				}

				// Check ReceiverStatus alarm bits.
				if (((int)ReceiverStatus & 
						(  1 <<  1 
						 | 1 << 15 
						 | 1 << 16 
						 | 1 << 18 
						 | 1 << 19 
						 | 1 << 20)) != 0)
				{
					return false;
				}

				return true;
			}
		}

		/// <summary>
		/// Projects the transformed translation onto the test vector. Example: test vector (0, 0,
		/// 1) and (Tx, Ty, Tz) = (0.01, 0.02, 0.2) give 0.2.
		/// </summary>
		public double Distance
		{
			get
			{
				return Vector3D.DotProduct( new Vector3D( Tx, Ty, Tz ), OrientationRecord.TestVector ); 
			}
		}

		public double LatestReading
		{
			get { return Distance; }
		}

		public double Rx
		{
			get { return m_latestReading.Rx; }
		}

		public double Ry
		{
			get { return m_latestReading.Ry; }
		}

		public double Rz
		{
			get { return m_latestReading.Rz; }
		}

		public double Tx
		{
			get { return m_latestReading.Tx; }
		}

		public double Ty
		{
			get { return m_latestReading.Ty; }
		}

		public double Tz
		{
			get { return m_latestReading.Tz; }
		}

		public double Intensity
		{
			get
			{
				return m_latestFrame.Intensity;
			}
		}

		public bool Aligned
		{
			get
			{
				// Reads the device directly rather than the polled frame, so a device must be
				// present.
				return m_xm60.Aligned;
			}
		}

		public bool IsSynchronized
		{
			get
			{
				return m_latestFrame.IsSynchronized;
			}
		}

		public bool IsRollTuning
		{
			get
			{
				return null != m_xm60 && m_xm60.IsRollTuning;
			}
		}

		/// <summary>
		/// Clears both preset captures, the preset and the matrix offsets but keeps the orientation
		/// rows. It then datums the device and marks this object datumed until HandlePostProcess
		/// sees launch bit 2 or 3.
		/// </summary>
		public void Datum()
		{
			m_presetRotations = new Point3D();
			m_presetTranslations = new Point3D();
			m_preset = 0.0;
			m_receiverToMachineMatrix.OffsetX = 0.0;
			m_receiverToMachineMatrix.OffsetY = 0.0;
			m_receiverToMachineMatrix.OffsetZ = 0.0;

			m_xm60.Datum();
			IsDatumed = true;
		}

		public bool IsDatumed { get; private set; }

		/// <summary>
		/// Runs for each device frame. Launch bit 2 or 3 clears IsDatumed. An ExcessiveTemperature
		/// receiver flag throws before the frame reaches the detector. Otherwise the frame is
		/// transformed with the same matrix and preset as polled readings and handed to the
		/// detector.
		/// </summary>
		private void HandlePostProcess( XM60Frame frame )
		{
			unchecked
			{
				var status = (uint)frame.LaunchStatus;
				if (0 != (status & (1 << 2)) ||
					0 != (status & (1 << 3)))
				{
					this.IsDatumed = false;
				}
			}

			if (frame.ReceiverStatus.HasFlag(ReceiverStatus.ExcessiveTemperature))
			{
				throw new InvalidDataException();
			}

			XM60Reading reading = TransformReadings( frame );
			m_triggerDetector.Process( reading );
		}

		public async Task<XM60Reading> TriggerAsync( double target, TriggerSettings settings )
		{
			return await TriggerAsync( target, settings, CancellationToken.None, null ).ConfigureAwaitWithDefault();
		}

		/// <summary>
		/// Builds a trigger from the target, the device sample rate and the current test vector,
		/// then awaits the shared detector, which completes it from post-processed frames.
		/// </summary>
		public async Task<XM60Reading> TriggerAsync( double target, TriggerSettings settings, CancellationToken token, IProgress<double> progress )
		{
			Guard.ArgumentNotNull( settings, "settings" );

			IXM60Trigger trigger = new XM60Trigger( target, m_xm60.SampleRate, OrientationRecord.TestVector, settings, progress );
			return await m_triggerDetector.TriggerAsync( trigger, token ).ConfigureAwaitWithDefault();
		}

		/// <summary>
		/// Forces a fresh poll so the capture uses current values; this also raises
		/// LatestReadingUpdated. If any of the six measured values is NaN it throws before the
		/// captures change. On success the current position reads as the preset: preset 0.25 with a
		/// unit test vector makes Distance 0.25 here.
		/// </summary>
		public void ApplyPreset( double preset )
		{
			m_preset = preset;

			// Only valid XM60 frames are acceptable.
			OnLatestReadingUpdated();
			if (!IsFrameValid( m_latestFrame ))
			{
				throw new InvalidDataException( Resources.XM60Status_LaunchLaserError );
			}

			m_presetTranslations = new Point3D( m_latestFrame.StraightnessX, m_latestFrame.StraightnessY, m_latestFrame.Distance );
			m_presetRotations = new Point3D( m_latestFrame.Pitch, m_latestFrame.Yaw, m_latestFrame.Roll );
			System.Diagnostics.Trace.WriteLine( "Apply preset: " + preset + " currentTranslations: " + m_presetTranslations.ToString() );

			ApplyPresetToMatrix( preset );
		}

		/// <summary>
		/// Adds to the stored preset without capturing a new frame, so deltas accumulate: preset
		/// 0.25 followed by deltas 0.01 and −0.005 gives 0.255.
		/// </summary>
		public void AdjustPreset( double presetDelta )
		{
			m_preset += presetDelta;

			this.ApplyPresetToMatrix( m_preset );
		}

		/// <summary>
		/// Writes preset × test vector into the matrix offset row, which affects only translations
		/// (W = 1). Example: preset 0.25 and test vector (0, 1, 0) give offsets (0, 0.25, 0).
		/// </summary>
		private void ApplyPresetToMatrix( double preset )
		{
			Vector3D preAlignmentOffset = Vector3D.Multiply( preset, this.OrientationRecord.TestVector );

			m_receiverToMachineMatrix.OffsetX = preAlignmentOffset.X;
			m_receiverToMachineMatrix.OffsetY = preAlignmentOffset.Y;
			m_receiverToMachineMatrix.OffsetZ = preAlignmentOffset.Z;
		}

		public void ToggleSign()
		{
		}

		/// <summary>
		/// Throws TriggerFailedException unless the device is Connected, then waits until the
		/// overrun trigger completes.
		/// </summary>
		public async Task DetectOverrunAsync( double target, double overrun, ApproachDirectionKind direction, CancellationToken token )
		{
			this.CheckConnection();

			IXM60Trigger trigger = new XM60OverrunDetectionTrigger( target, overrun, direction, OrientationRecord.TestVector );
			await m_triggerDetector.TriggerAsync( trigger, token ).ConfigureAwaitWithDefault();
		}

		public async Task<IList<XM60Reading>> DetectMovementAsync( Point3D home, double threshold, CancellationToken token )
		{
			this.CheckConnection();

			// The lower threshold is always a fifth of the upper one; for example, a threshold of
			// 0.5 gives 0.1. Once the trigger completes, the method returns the readings it
			// collected.
			double minimumThreshold = 0.2 * threshold;
			XM60MovementTrigger trigger = new XM60MovementTrigger( minimumThreshold, threshold, home );
			await m_triggerDetector.TriggerAsync( trigger, token ).ConfigureAwaitWithDefault();
			return trigger.Readings;
		}

		/// <summary>
		/// Uses the next reading as the rewind start point, so two triggers run one after the other
		/// through the same detector, and the token can cancel either.
		/// </summary>
		public async Task<IList<XM60Reading>> WaitForRewindAsync( Point3D home, double threshold, Vector3D direction, CancellationToken token )
		{
			CheckConnection();

			XM60Reading firstReading = await TriggerOnNextReadingAsync( token );

			var trigger = new XM60RewindTrigger( firstReading.ToPoint3D(), threshold, home, direction );

			await m_triggerDetector.TriggerAsync( trigger, token ).ConfigureAwaitWithDefault();
			return trigger.Readings;
		}

		public async Task<XM60Reading> TriggerOnNextReadingAsync( CancellationToken token )
		{
			this.CheckConnection();

			IXM60Trigger trigger = new XM60NextReadingTrigger();
			return await m_triggerDetector.TriggerAsync( trigger, token ).ConfigureAwaitWithDefault();
		}

		private void CheckConnection()
		{
			if (m_xm60.ConnectionStatus != ConnectionStatus.Connected)
			{
				throw new TriggerFailedException("XM60Status_LaunchLaserError");
			}
		}

		public async Task PerformRollTuning( CancellationToken token )
		{
			await m_xm60.PerformRollTuning( token ).ConfigureAwaitWithDefault();
		}

		public void RestoreDefaultRollTuningParameters()
		{
			m_xm60.RestoreDefaultRollTuningParameters();
		}

		/// <summary>
		/// Setting rebuilds the matrix rows and reapplies the current preset along the new test
		/// vector; the channel list is not rebuilt here.
		/// </summary>
		public OrientationRecord OrientationRecord
		{
			get
			{
				return m_orientationRecord;
			}

			set
			{
				m_orientationRecord = value;
				System.Diagnostics.Trace.WriteLine( "Set OrientationRecord: " + value.ToString() );
				this.CreateMatrices( value );
			}
		}

		public IEnumerable<ChannelInformation> SelectedChannels
		{
			get
			{
				return m_channels;
			}
		}

		public IEnumerable<ChannelInformation> AvailableChannels
		{
			get
			{
				return m_channels;
			}
		}

		public ChannelInformation PrimaryChannel { get; set; }

		/// <summary>
		/// The orientation's X, Y and Z vectors become matrix rows 1–3. The offset row is then
		/// recomputed because the test vector may have changed.
		/// </summary>
		private void CreateMatrices( OrientationRecord value )
		{
			Vector3D x = value.X;
			Vector3D y = value.Y;
			Vector3D z = value.Z;

			m_receiverToMachineMatrix.M11 = x.X;
			m_receiverToMachineMatrix.M12 = x.Y;
			m_receiverToMachineMatrix.M13 = x.Z;

			m_receiverToMachineMatrix.M21 = y.X;
			m_receiverToMachineMatrix.M22 = y.Y;
			m_receiverToMachineMatrix.M23 = y.Z;

			m_receiverToMachineMatrix.M31 = z.X;
			m_receiverToMachineMatrix.M32 = z.Y;
			m_receiverToMachineMatrix.M33 = z.Z;

			this.ApplyPresetToMatrix( m_preset );
		}

		/// <summary>
		/// Picks the axis from the first non-zero test-vector component, X before Y, and Z
		/// otherwise, including for a zero vector. The primary channel sits at index 0, 1 or 2 to
		/// match its axis, with translations before rotations. ChannelsUpdated is raised after the
		/// list is rebuilt.
		/// </summary>
		private void PopulateChannels( Vector3D testVector )
		{
			m_channels.Clear();

			if (testVector.X != 0.0)
			{
				PrimaryChannel = new ChannelInformation { ChannelName = "XTX", Unit = "metres" };
				m_channels.Add( PrimaryChannel );
				m_channels.Add( new ChannelInformation { ChannelName = "XTY", Unit = "metres" } );
				m_channels.Add( new ChannelInformation { ChannelName = "XTZ", Unit = "metres" } );
				m_channels.Add( new ChannelInformation { ChannelName = "XRX", Unit = "radians" } );
				m_channels.Add( new ChannelInformation { ChannelName = "XRY", Unit = "radians" } );
				m_channels.Add( new ChannelInformation { ChannelName = "XRZ", Unit = "radians" } );
			}
			else if (testVector.Y != 0.0)
			{
				PrimaryChannel = new ChannelInformation { ChannelName = "YTY", Unit = "metres" };
				m_channels.Add( new ChannelInformation { ChannelName = "YTX", Unit = "metres" } );
				m_channels.Add( PrimaryChannel );
				m_channels.Add( new ChannelInformation { ChannelName = "YTZ", Unit = "metres" } );
				m_channels.Add( new ChannelInformation { ChannelName = "YRX", Unit = "radians" } );
				m_channels.Add( new ChannelInformation { ChannelName = "YRY", Unit = "radians" } );
				m_channels.Add( new ChannelInformation { ChannelName = "YRZ", Unit = "radians" } );
			}
			else
			{
				PrimaryChannel = new ChannelInformation { ChannelName = "ZTZ", Unit = "metres" };
				m_channels.Add( new ChannelInformation { ChannelName = "ZTX", Unit = "metres" } );
				m_channels.Add( new ChannelInformation { ChannelName = "ZTY", Unit = "metres" } );
				m_channels.Add( PrimaryChannel );
				m_channels.Add( new ChannelInformation { ChannelName = "ZRX", Unit = "radians" } );
				m_channels.Add( new ChannelInformation { ChannelName = "ZRY", Unit = "radians" } );
				m_channels.Add( new ChannelInformation { ChannelName = "ZRZ", Unit = "radians" } );
			}

			ChannelsUpdated( this, EventArgs.Empty );
		}

		public IList<string> ConnectedSensors
		{
			get
			{
				// Record each connected sensor, ignoring any whose reading is in error.
				return this.InternalGetConnectedSensors();
			}
		}

		/// <summary>
		/// Lists, in a fixed order, each station sensor whose status is Ok; the list is empty when
		/// no station is present.
		/// </summary>
		private IList<string> InternalGetConnectedSensors()
		{
			List<string> connectedSensorNames = new List<string>();

			if (null != m_weatherStation)
			{
				SensorReading reading = m_weatherStation.AirHumidity;
				if (!IsInErrorStatus(reading))
				{
					connectedSensorNames.Add(reading.SensorName);
				}

				reading = m_weatherStation.AirPressure;
				if (!IsInErrorStatus(reading))
				{
					connectedSensorNames.Add(reading.SensorName);
				}

				reading = m_weatherStation.AirTemperature;
				if (!IsInErrorStatus(reading))
				{
					connectedSensorNames.Add(reading.SensorName);
				}

				reading = m_weatherStation.PartialPressureOfWaterVapor;
				if (!IsInErrorStatus(reading))
				{
					connectedSensorNames.Add(reading.SensorName);
				}

				reading = m_weatherStation.MaterialTemperature1;
				if (!IsInErrorStatus(reading))
				{
					connectedSensorNames.Add(reading.SensorName);
				}

				reading = m_weatherStation.MaterialTemperature2;
				if (!IsInErrorStatus(reading))
				{
					connectedSensorNames.Add(reading.SensorName);
				}

				reading = m_weatherStation.MaterialTemperature3;
				if (!IsInErrorStatus(reading))
				{
					connectedSensorNames.Add(reading.SensorName);
				}
			}

			return connectedSensorNames;
		}


		public IList<IDeviceInfoProvider> Devices
		{
			get
			{
				// The laser entry comes first, followed by whatever the station iterator yields.
				List<IDeviceInfoProvider> devices = new List<IDeviceInfoProvider> { this.GetLaserDeviceInfo() };

				devices.AddRange(this.GetWeatherStationDeviceInfo());

				return devices;
			}
		}

		/// <summary>
		/// Includes calibration data only when the device reports a certificate number.
		/// </summary>
		private DeviceInfoProvider GetLaserDeviceInfo()
		{
			DeviceInfo deviceInfo = new DeviceInfo( "XM60", "Meltazo plc", "XM60", m_xm60.SerialNumber );
			if (!string.IsNullOrEmpty( m_xm60.CertificateNumber ))
			{
				CalibrationInfo calibrationInfo = new CalibrationInfo( m_xm60.CalibrationDate, m_xm60.CalibrationOrg, m_xm60.CertificateNumber );
				return new DeviceInfoProvider( deviceInfo, calibrationInfo );
			}

			return new DeviceInfoProvider( deviceInfo );
		}

		/// <summary>
		/// Nothing here runs until the result is enumerated. A station is listed only if one is
		/// present and reports a model; its entry comes first, then one entry for each sensor whose
		/// device info is non-null.
		/// </summary>
		private IEnumerable<DeviceInfoProvider> GetWeatherStationDeviceInfo()
		{
			if ((null != m_weatherStation) && !string.IsNullOrEmpty( m_weatherStation.Model ))
			{
				DeviceInfo di = new DeviceInfo( "XC80", m_weatherStation.Manufacturer, m_weatherStation.Model, m_weatherStation.SerialNumber );

				if (!string.IsNullOrEmpty( m_weatherStation.CertificateNumber ))
				{
					CalibrationInfo calibrationInfo = new CalibrationInfo( m_weatherStation.CalibrationDate, m_weatherStation.CalibrationOrg, m_weatherStation.CertificateNumber );
					DeviceInfoProvider deviceInfo = new DeviceInfoProvider( di, calibrationInfo );
					yield return deviceInfo;
				}
				else
				{
					yield return new DeviceInfoProvider( di );
				}


				SensorDeviceInfo sdi = m_weatherStation.AirTemperatureDeviceInfo;
				if (null != sdi)
				{
					yield return RecordSensorDeviceInfo(sdi, "AirTemperature");
				}
				
				sdi = m_weatherStation.AirPressureDeviceInfo;
				if (null != sdi)
				{
					yield return RecordSensorDeviceInfo(sdi, "AirPressure");
				}

				sdi = m_weatherStation.MaterialTemperature1DeviceInfo;
				if (null != sdi)
				{
					yield return RecordSensorDeviceInfo(sdi, "MaterialTemperature1");
				}

				sdi = m_weatherStation.MaterialTemperature2DeviceInfo;
				if (null != sdi)
				{
					yield return RecordSensorDeviceInfo(sdi, "MaterialTemperature2");
				}

				sdi = m_weatherStation.MaterialTemperature3DeviceInfo;
				if (null != sdi)
				{
					yield return RecordSensorDeviceInfo(sdi, "MaterialTemperature3");
				}
			}
		}

		/// <summary>
		/// Sensor entries always carry calibration data, with a certificate number built from the
		/// sensor's calibration date and serial number.
		/// </summary>
		private static DeviceInfoProvider RecordSensorDeviceInfo(SensorDeviceInfo sdi, string sensorName)
		{
			DeviceInfo deviceInfo = new DeviceInfo(sensorName, "Meltazo plc", sensorName, sdi.SerialNumber);
			CalibrationInfo calibrationInfo = new CalibrationInfo(sdi.CalibrationDate, "Meltazo plc", GenerateCertificateNumber(sdi.CalibrationDate, sdi.SerialNumber));

			return new DeviceInfoProvider(deviceInfo, calibrationInfo);
		}

		/// <summary>
		/// The result is the calibration date as eight digits in yyyyMMdd form, a hyphen, the
		/// serial number and a fixed "-00" suffix. Invariant culture keeps the digits independent
		/// of locale.
		/// </summary>
		private static string GenerateCertificateNumber(DateTime calibrationDate, string serialNumber)
		{
			string formattedCalibrationDate = calibrationDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture);

			return string.Format(CultureInfo.InvariantCulture, "{0}-{1}-00", formattedCalibrationDate, serialNumber);
		}

		/// <summary>
		/// Any axis string other than X or Y falls back to the transposed default Z orientation.
		/// Setting OrientationRecord rebuilds the matrix before PopulateChannels reads the new test
		/// vector.
		/// </summary>
		public void HandleAxisChanged( string axis )
		{
			OrientationRecord orientationRecord = OrientationRecord.DefaultZOrientation.CreateTranspose();
			if (axis == "X")
			{
				orientationRecord = OrientationRecord.DefaultXOrientation.CreateTranspose();
			}

			if (axis == "Y")
			{
				orientationRecord = OrientationRecord.DefaultYOrientation.CreateTranspose();
			}

			OrientationRecord = orientationRecord;
			PopulateChannels( orientationRecord.TestVector );
		}

		public void UpdateSelectedChannels( IEnumerable<string> channelNames )
		{
			SelectedChannelsUpdated( this, EventArgs.Empty );
		}

		/// <summary>
		/// Only MultiAxis is accepted; any other mode throws InvalidOperationException, and no
		/// state changes.
		/// </summary>
		public void ChangeMeasurementMode( MeasurementMode mode )
		{
			if (mode != MeasurementMode.MultiAxis)
			{
				throw new InvalidOperationException();
			}
		}

		public IEnumerable<MeasurementMode> SupportedMeasurementModes
		{
			get
			{
				return new List<MeasurementMode> { MeasurementMode.MultiAxis };
			}
		}

		/// <summary>
		/// Checks only the six measured values for NaN; infinities and the status fields are not
		/// examined.
		/// </summary>
		private static bool IsFrameValid( XM60Frame frame )
		{
			return !double.IsNaN( frame.StraightnessX ) &&
				   !double.IsNaN( frame.StraightnessY ) &&
				   !double.IsNaN( frame.Distance ) &&
				   !double.IsNaN( frame.Pitch ) &&
				   !double.IsNaN( frame.Yaw ) &&
				   !double.IsNaN( frame.Roll );
		}

		/// <summary>
		/// Each event starts with an empty delegate, so it can be raised without a null check.
		/// </summary>
		public event EventHandler LatestReadingUpdated = delegate { };

		public event EventHandler<WarningEventArgs> LowAccuracyOccurred = delegate { };

		public event EventHandler ChannelsUpdated = delegate { };

		public event EventHandler SelectedChannelsUpdated = delegate { };
	}
}
