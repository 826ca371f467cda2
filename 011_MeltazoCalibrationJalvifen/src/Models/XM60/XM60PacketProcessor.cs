/*
 * Turns raw XM-60 launch and receiver packets into filtered measurement frames. From launch
 * packets it takes three counts, A, B and C, zeroes them with datum filters, scales them to
 * microns with the lambda values and combines them into distance, pitch and yaw. Receiver packets
 * give straightness from the second position sensor, calibrated roll, and absolute pitch and yaw
 * from comparing the two sensors. Each frame is boxcar-averaged, stored as the latest frame behind
 * the read-only properties and passed to a frame synchronizer built with the post-filter action.
 * Datum re-zeroes the launch channels, and AveragingSize sets the window of all six filters at
 * once.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;

using Meltazo.Calibration.Devices.XM;
using Meltazo.Calibration.Devices.XM.RollTuning;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class XM60PacketProcessor
    {
        /// <summary>
        /// These scales are applied to the difference between the two position-sensor readings in
        /// CalculateAbsolutePitchAndYaw.
        /// </summary>
        private const double AbsolutePitchScale = 31.29; //microns
        private const double AbsoluteYawScale = 663.2; //microns

        /// <summary>
        /// The reference is read and swapped atomically through Lambda. Launch Process copies it
        /// once per packet.
        /// </summary>
        private XM60Lambdas m_lambdas;
        private XM60Configuration m_configuration;
        /// <summary>
        /// There is one datum filter per launch channel, applied to the position before scaling to
        /// microns. Datum resets all three.
        /// </summary>
        private DatumFilter m_datumA;
        private DatumFilter m_datumB;
        private DatumFilter m_datumC;
        /// <summary>
        /// These hold the latest launch and receiver frames. The measurement properties read them,
        /// so they show only the last processed packet, or default values before any packet
        /// arrives.
        /// </summary>
        private XM60LaunchFrame m_launchFrame;
        private XM60ReceiverFrame m_receiverFrame;
        private XM60FrameSynchronizer m_frameSynchronizer;
        private RollCalibrator m_rollCalibrator;

        private int m_packetTimeStamp;
        /// <summary>
        /// These are the cosine and sine of the second sensor's theta, computed once in the
        /// constructor. Receiver Process uses them to rotate straightness.
        /// </summary>
        private double m_cosTheta;
        private double m_sinTheta;
        /// <summary>
        /// These hold the last roll and straightness values from before boxcar averaging.
        /// </summary>
        private double m_rawRoll;
        private double m_rawStraightnessY;
        private double m_rawStraightnessX;

        /// <summary>
        /// There is one averaging filter per output axis. The launch Process uses distance, pitch
        /// and yaw, and the receiver Process uses roll and both straightness axes.
        /// </summary>
        private Boxcar2Filter m_boxCarFilterYaw;
        private Boxcar2Filter m_boxCarFilterRoll;
        private Boxcar2Filter m_boxCarFilterDistance;
        private Boxcar2Filter m_boxCarFilterPitch;
        private Boxcar2Filter m_boxCarFilterStraightnessX;
        private Boxcar2Filter m_boxCarFilterStraightnessY;

        /// <summary>
        /// Counts are multiplied by lambda and by this factor. For example, 1000 counts with lambda
        /// 0.6 gives 300.
        /// </summary>
        private const double OpticalFactor = 0.5;

        /// <summary>
        /// Configuration and rollCalibrator must not be null. postFilter is passed to the
        /// synchronizer without a check.
        /// </summary>
        public XM60PacketProcessor(XM60Configuration configuration, Action<XM60Frame> postFilter, RollCalibrator rollCalibrator)
        {
            Guard.ArgumentNotNull(configuration, "configuration");
            Guard.ArgumentNotNull(rollCalibrator, "rollCalibrator");

            // The filters start with size 1 until AveragingSize is set.
            InitializeAveragingFilters(1);
            m_configuration = configuration;
            m_launchFrame = new XM60LaunchFrame();
            m_receiverFrame = new XM60ReceiverFrame();
            m_rollCalibrator = rollCalibrator;
            m_frameSynchronizer = new XM60FrameSynchronizer(postFilter);
            m_lambdas = new XM60Lambdas();
            m_datumA = new DatumFilter();
            m_datumB = new DatumFilter();
            m_datumC = new DatumFilter();
            MaterialExpansionFactor = 1.0;
            Gains = new XM60Gains { GainA = 0, GainB = 0 }; // Implied 0dB, hart-coded for non-XM-70 systems.
            // Theta is stored in millionths of a radian, so multiplying by 1e-06 gives radians for
            // Math.Cos and Math.Sin. For example, theta 1000 gives 0.001 rad.
            m_cosTheta = Math.Cos(m_configuration.Psd2Configuration.Theta * 1e-06);
            m_sinTheta = Math.Sin(m_configuration.Psd2Configuration.Theta * 1e-06);
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public XM60Lambdas Lambda
        {
            get
            {
                // CompareExchange with null and null is an atomic read that never changes the
                // field.
                return Interlocked.CompareExchange(ref m_lambdas, null, null);
            }
            set
            {
                // A new lambda set takes effect from the next launch packet that Process reads.
                Interlocked.Exchange(ref m_lambdas, value);
            }
        }

        public LaunchStatus LaunchStatus
        {
            get { return m_launchFrame.Status; }
        }

        public Int32 SignalStrength
        {
            get { return m_launchFrame.SignalStrength; }
        }

        public Double Distance
        {
            get { return m_launchFrame.Distance; }
        }

        public Double Pitch
        {
            get { return m_launchFrame.Pitch; }
        }

        public Double Yaw
        {
            get { return m_launchFrame.Yaw; }
        }

        public Double StraightnessX
        {
            get { return m_receiverFrame.StraightnessX; }
        }

        public Double StraightnessY
        {
            get { return m_receiverFrame.StraightnessY; }
        }

        public Double Roll
        {
            get { return m_receiverFrame.Roll; }
        }

        public Double BatteryLevel
        {
            get { return m_receiverFrame.BatteryChargeRemaining; }
        }

        public Double RawStraightnessX
        {
            get { return m_rawStraightnessX; }
        }

        public Double RawStraightnessY
        {
            get { return m_rawStraightnessY; }
        }

        public Double RawRoll
        {
            get { return m_rawRoll; }
        }

        public ReceiverStatus ReceiverStatus
        {
            get { return m_receiverFrame.Status; }
        }

        public double Intensity
        {
            get { return m_receiverFrame.Intensity; }
        }

        /// <summary>
        /// Each receiver packet sets this to true when the rotated, unfiltered straightness lies
        /// within the calibrated range.
        /// </summary>
        public Boolean Aligned
        {
            get;
            private set;
        }

        public Boolean IsSynchronized
        {
            get { return m_frameSynchronizer.IsSynchronized; }
        }

        public XM60Gains Gains
        {
            get;
            set;
        }

        /// <summary>
        /// CalculateAbsolutePitchAndYaw sets this, and receiver Process calls that method for every
        /// packet.
        /// </summary>
        public Double AbsolutePitch
        {
            get;
            private set;
        }

        public Double AbsoluteYaw
        {
            get;
            private set;
        }

        /// <summary>
        /// Processes launch packets.
        /// </summary>
        /// <param name="buffer">The buffer containing the packets.</param>
        /// <param name="offset">The offset of the first packet to process.</param>
        /// <param name="count">The number of packets to process.</param>
        /// <exception cref="ArgumentNullException"><paramref name="buffer"/> is <b>null</b>.</exception>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="offset"/> is out of the array bounds. <para>-or-</para><paramref name="count"/> 
        /// produces a range that exceeds the bounds of the array.</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void Process(LaunchPacket[] buffer, Int32 offset, Int32 count)
        {
            // A null buffer or a range outside the array throws before any packet is handled.
            Guard.BufferArgumentInvalid(buffer, offset, count);

            for (Int32 i = offset; i < offset + count; ++i)
            {
                m_packetTimeStamp++;
                var packet = buffer[i];
                // One copy of the reference means a concurrent Lambda set cannot mix old and new
                // values within a single packet.
                var lambads = m_lambdas;
                var a = CalculateA(packet, lambads.LambdaA);
                var b = CalculateB(packet, lambads.LambdaB);
                var c = CalculateC(packet, lambads.LambdaC);
                // Distance is a - b + c times MaterialExpansionFactor, pitch is c - b over
                // PitchScale, and yaw is a - b over YawScale. For example, a=10, b=4 and c=6 give
                // distance 12, pitch 2/PitchScale and yaw 6/YawScale.
                var frame = new XM60LaunchFrame
                {
                    Status = packet.Status,
                    SignalStrength = CalculateSignalStrength(packet),
                    Distance = (a - b + c) * MaterialExpansionFactor,
                    Pitch = (c - b) / m_configuration.PitchScale,
                    Yaw = (a - b) / m_configuration.YawScale,
                    SyncCount = packet.SyncCount,
                    Temperature = CalculateLaunchTemperature(packet.Temperature),
                };
                // Only distance, pitch and yaw are averaged. Status, signal strength and
                // temperature stay as read.
                frame.Distance = m_boxCarFilterDistance.Process(frame.Distance);
                frame.Pitch = m_boxCarFilterPitch.Process(frame.Pitch);
                frame.Yaw = m_boxCarFilterYaw.Process(frame.Yaw);
                // The stored frame holds the averaged values, so Distance, Pitch and Yaw return
                // them.
                m_launchFrame = frame;
                m_frameSynchronizer.Process(frame);
            }
        }

        private static Double CalculateLaunchTemperature(Int16 temperature)
        {
            // The raw reading is divided by 128, so 3200 gives 25.0.
            return temperature / 128d;
        }

        private static Double CalculateReceiverTemperature(Int16 temperature)
        {
            // This equals dividing by 256, so 6400 gives 25.0.
            return temperature / 16d * 0.0625;
        }
        /// <summary>
        /// Performs the stabilization function.
        /// </summary>
        public void Datum()
        {
            // This resets the three datum filters and the distance, pitch and yaw averages. Roll
            // and straightness averaging are left untouched.
            m_datumA.ResetFilter();
            m_datumB.ResetFilter();
            m_datumC.ResetFilter();
            m_boxCarFilterDistance.ResetFilter();
            m_boxCarFilterPitch.ResetFilter();
            m_boxCarFilterYaw.ResetFilter();
        }


        /// <summary>
        /// Gets or sets the material expansion factor applied to the distance axis.
        /// </summary>
        public Double MaterialExpansionFactor
        {
            get;
            set;
        }

        private Double CalculateA(LaunchPacket packet, Double lambda)
        {
            var count = CalculateLaunchPosition(packet.CountA, packet.AngleA);
            count = m_datumA.Process(count);
            count = count * lambda * OpticalFactor; // Convert from counts to microns
            return count;
        }

        private Double CalculateB(LaunchPacket packet, Double lambda)
        {
            var count = CalculateLaunchPosition(packet.CountB, packet.AngleB);
            count = m_datumB.Process(count);
            count = count * lambda * OpticalFactor; // Convert from counts to microns
            return count;
        }

        private Double CalculateC(LaunchPacket packet, Double lambda)
        {
            var count = CalculateLaunchPosition(packet.CountC, packet.AngleC);
            count = m_datumC.Process(count);
            count = count * lambda * OpticalFactor; // Convert from counts to microns
            return count;
        }

        private static Double CalculateLaunchPosition(Int32 count, UInt16 angle)
        {
            // The 16-bit angle is the fractional part of a count. For example, count 10 with angle
            // 32768 gives 10.5.
            return count + (angle / 65536d);
        }

        private static Int32 CalculateSignalStrength(LaunchPacket packet)
        {
            var signalA = CalculateSignalStrength(packet.MagnitudeA);
            var signalB = CalculateSignalStrength(packet.MagnitudeB);
            var signalC = CalculateSignalStrength(packet.MagnitudeC);
            // The weakest of the three channels sets the strength, rounded to the nearest integer.
            return (Int32)Math.Round(Min(signalA, signalB, signalC));
        }

        private static Double CalculateSignalStrength(Double magnitude)
        {
            // A magnitude of 32767 maps to 120, and 16384 gives about 60.
            return magnitude * 120d / 32767d;
        }

        private static Double Min(Double a, Double b, Double c)
        {
            return Math.Min(Math.Min(a, b), c);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void CalculateAbsolutePitchAndYaw(ReceiverPacket packet)
        {
            Guard.ArgumentNotNull(packet, "packet");

            var x1Channel = packet.ScaleStraightness(packet.X1); // field intensity adjusted lateral displacement on first axis. Takes into account ifac (orthogonality) and thetac (theta) retrieved from rom during power up in 10**6 range.
            var y1Channel = packet.ScaleStraightness(packet.Y1); // field intensity adjusted lateral displacement on second axis. Takes into account ifac (orthogonality) and thetac (theta) retrieved from rom during power up in 10**6 range.

            // account for the sum (i.e. total beam intensity i.e. the 2 orthogonal axes of PSD & preamp gain)
            x1Channel = x1Channel * packet.IPreGain / (2 * packet.I1 * Gains.GainRatio);
            y1Channel = y1Channel * packet.IPreGain / (2 * packet.I1 * Gains.GainRatio);

            // remove null offset constant
            x1Channel -= m_configuration.PsdOffsetXCounts;
            y1Channel -= m_configuration.PsdOffsetYCounts;

            // CARTO-3695 - Divide by 1e6 here on correct order of operations
            x1Channel = 1e-6 * ((m_configuration.Psd1Configuration.XScale * x1Channel) - m_configuration.Psd1Configuration.YScale * (m_configuration.Psd1Configuration.Orthogonality * 1e-06) * y1Channel);
            y1Channel = 1e-6 * ((m_configuration.Psd1Configuration.YScale * y1Channel));

            double theta = m_configuration.Psd1Configuration.Theta / 1e6; // Defined in sprekd.for as THEPSD
            // In this WPF Matrix, Point.Multiply treats the point as a row vector. So x' = x cos -
            // y sin and y' = x sin + y cos.
            var channelOneRotation = new System.Windows.Media.Matrix(Math.Cos(theta), Math.Sin(theta), -Math.Sin(theta), Math.Cos(theta), 0, 0);

            double wollastonTheta = m_configuration.WollastonRotation / 1e6;
            var channelTwoRotation = new System.Windows.Media.Matrix(Math.Cos(wollastonTheta), Math.Sin(wollastonTheta), -Math.Sin(wollastonTheta), Math.Cos(wollastonTheta), 0, 0);

            var psd1Position = new System.Windows.Point(x1Channel, y1Channel);
            // The first sensor's position is rotated by its own theta and then by the Wollaston
            // rotation. The second sensor's position gets only the Wollaston rotation.
            psd1Position = System.Windows.Point.Multiply(psd1Position, channelOneRotation);
            psd1Position = System.Windows.Point.Multiply(psd1Position, channelTwoRotation);

            // Straightness here is not rotated by the second sensor's theta, unlike in receiver
            // Process.
            var straightnessX = CalculateStraightnessX(packet);
            var straightnessY = CalculateStraightnessY(packet);
            var psd2Position = new System.Windows.Point(straightnessX, straightnessY);
            psd2Position = System.Windows.Point.Multiply(psd2Position, channelTwoRotation);

            // positions are in mm
            AbsolutePitch = AbsolutePitchScale * (psd2Position.Y - psd1Position.Y);
            AbsoluteYaw = AbsoluteYawScale * (psd2Position.X - psd1Position.X);
        }

        /// <summary>
        /// Processes receiver packets.
        /// </summary>
        /// <param name="buffer">The buffer containing the packets.</param>
        /// <param name="offset">The offset of the first packet to process.</param>
        /// <param name="count">The number of packets to process.</param>
        /// <exception cref="ArgumentNullException"><paramref name="buffer"/> is <b>null</b>.</exception>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="offset"/> is out of the array bounds. <para>-or-</para><paramref name="count"/> 
        /// produces a range that exceeds the bounds of the array.</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void Process(ReceiverPacket[] buffer, Int32 offset, Int32 count)
        {
            Guard.BufferArgumentInvalid(buffer, offset, count);

            for (Int32 i = offset; i < offset + count; ++i)
            {
                var packet = buffer[i];
                var straightnessX = CalculateStraightnessX(packet);
                var straightnessY = CalculateStraightnessY(packet);
                // Straightness is rotated by the second sensor's theta using the cached cosine and
                // sine. A theta of 0 leaves x and y unchanged.
                double x = (m_cosTheta * straightnessX) + (m_sinTheta * straightnessY);
                double y = (-m_sinTheta * straightnessX) + (m_cosTheta * straightnessY);

                // Absolute pitch and yaw must be updated before the frame is built, so the frame
                // copies this packet's values.
                CalculateAbsolutePitchAndYaw(packet);
                XM60ReceiverFrame frame = new XM60ReceiverFrame
                {
                    Status = packet.Status,
                    StraightnessX = x,
                    StraightnessY = y,
                    Roll = CalculateRoll(packet),
                    Intensity = packet.IPreGain,
                    SyncCount = packet.SyncCount,
                    BatteryChargeRemaining = CalculateBatteryLevelPercentage(packet.BatteryLevel),
                    AbsolutePitch = AbsolutePitch,
                    AbsoluteYaw = AbsoluteYaw,
                    Temperature = CalculateReceiverTemperature(packet.Temperature),
                };
                // The unfiltered radius is compared with the calibrated range times 1e-6. For
                // example, x 0.3 and y 0.4 give a radius of 0.5, which counts as aligned only if
                // the range exceeds 500000.
                Aligned = Math.Sqrt(frame.StraightnessX * frame.StraightnessX + frame.StraightnessY * frame.StraightnessY) < (m_configuration.StraightnessCalibratedRange / 1e6);

                // The raw values are saved before averaging overwrites the frame's fields.
                m_rawRoll = frame.Roll;
                m_rawStraightnessX = frame.StraightnessX;
                m_rawStraightnessY = frame.StraightnessY;

                frame.Roll = m_boxCarFilterRoll.Process(frame.Roll);
                frame.StraightnessX = m_boxCarFilterStraightnessX.Process(frame.StraightnessX);
                frame.StraightnessY = m_boxCarFilterStraightnessY.Process(frame.StraightnessY);
                // The synchronizer gets the frame before it becomes m_receiverFrame, so during
                // that call the receiver properties still show the previous packet.
                m_frameSynchronizer.Process(frame);
                m_receiverFrame = frame;
            }
        }

        private static double CalculateBatteryLevelPercentage(byte batteryLevel)
        {
            // Only the low five bits count. So 31 maps to 100 percent and 15 to about 48.4.
            return (batteryLevel & 0x1f) / 31d * 100;
        }

        private double CalculateRoll(ReceiverPacket packet)
        {
            // The calibrator gets both intensities and the raw roll difference. Its result is
            // scaled by 1e-06.
            var sample = new RollSample { I1 = packet.I1, I2 = packet.I2, RollDifference = packet.Roll };
            var calibratedRoll = m_rollCalibrator.CalculateCalibratedRoll(sample);
            return 1e-06 * calibratedRoll;
        }

        private double CalculateStraightnessX(ReceiverPacket packet)
        {
            var xChannel = packet.ScaleStraightness(packet.X2);
            var yChannel = packet.ScaleStraightness(packet.Y2);
            // X is corrected for non-orthogonality by subtracting the Y channel scaled by the
            // orthogonality, which is in millionths. The whole result is then multiplied by 1e-06.
            return 1e-06 * ((m_configuration.Psd2Configuration.XScale * xChannel) - m_configuration.Psd2Configuration.YScale * (m_configuration.Psd2Configuration.Orthogonality * 1e-06) * yChannel);
        }

        private double CalculateStraightnessY(ReceiverPacket packet)
        {
            var yChannel = packet.ScaleStraightness(packet.Y2);
            // Y is only scaled, with no orthogonality term.
            return 1e-06 * (m_configuration.Psd2Configuration.YScale * yChannel);
        }

        public Int32 AveragingSize
        {
            get
            {
                // The getter reports the yaw filter's size. This matches the others only while the
                // setter is the only thing that changes sizes.
                return m_boxCarFilterYaw.Size;
            }
            set
            {
                // One window size is applied to all six filters.
                m_boxCarFilterYaw.Size = value;
                m_boxCarFilterRoll.Size = value;
                m_boxCarFilterDistance.Size = value;
                m_boxCarFilterPitch.Size = value;
                m_boxCarFilterStraightnessX.Size = value;
                m_boxCarFilterStraightnessY.Size = value;
            }
        }

        public double LaunchTemperature
        {
            get
            {
                return m_launchFrame.Temperature;
            }
        }

        public double ReceiverTemperature
        {
            get
            {
                return m_receiverFrame.Temperature;
            }
        }

        /// <summary>
        /// All six filters are replaced with new ones of the given size, and each is reset.
        /// </summary>
        internal void InitializeAveragingFilters(Int32 size)
        {
            m_boxCarFilterYaw = new Boxcar2Filter(size);
            m_boxCarFilterRoll = new Boxcar2Filter(size);
            m_boxCarFilterDistance = new Boxcar2Filter(size);
            m_boxCarFilterPitch = new Boxcar2Filter(size);
            m_boxCarFilterStraightnessX = new Boxcar2Filter(size);
            m_boxCarFilterStraightnessY = new Boxcar2Filter(size);
            m_boxCarFilterDistance.ResetFilter();
            m_boxCarFilterYaw.ResetFilter();
            m_boxCarFilterRoll.ResetFilter();
            m_boxCarFilterPitch.ResetFilter();
            m_boxCarFilterStraightnessX.ResetFilter();
            m_boxCarFilterStraightnessY.ResetFilter();
        }
    }
}
