using System;
using Meltazo.IO.Properties;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class Differentiator
    /// </summary>
    public class Differentiator : ChannelFilter
    {
        private delegate double DifferentiatorMethod ();

        private readonly int m_size;
        private readonly double m_inputFrequency;
        private readonly double m_samplingFrequency;
        private double[] m_buffer;
        private int m_index;
        private DifferentiatorMethod OutputFilter;

        /// <summary>
        /// Differentiator may be used to obtain the transformed value of a time
        /// domain encoder value. The reference value is a delayed copy of the
        /// input value. Changes in input velocity can be determined by differentiating
        /// the stream using a lower sampling rate. For this to work properly a minimum
        /// rate of 2N-1 (where N is the downsample factor) must be maintained,
        /// which can produce an update latency of ~3N (at 2N-1) to ~5N (if input rate is only slightly
        /// above the module update rate).
        /// </summary>
        /// <param name="downsamplingFactor">The downsampling factor (decimation factor)</param>
        /// <param name="inputFrequency">The source input frequency, or input sampling frequency to the downsampler</param>
        public Differentiator (int downsamplingFactor, double inputFrequency) : this (downsamplingFactor, inputFrequency, DifferentiationKind.Displacement)
        {
        }

        /// <summary>
        /// Differentiator may be used to obtain the transformed value of a time
        /// domain encoder value. The reference value is a delayed copy of the
        /// input value. Changes in input velocity can be determined by differentiating
        /// the stream using a lower sampling rate. For this to work properly a minimum
        /// rate of 2N-1 (where N is the downsample factor) must be maintained,
        /// which can produce an update latency of ~3N (at 2N-1) to ~5N (if input rate is only slightly
        /// above the module update rate).
        /// </summary>
        /// <param name="downsamplingFactor">The downsampling factor (decimation factor)</param>
        /// <param name="inputFrequency">The source input frequency, or input sampling frequency to the downsampler</param>
        /// <param name="outputKind">The differentiation mode. Can be one of Displacement (default), Velocity, or Acceleration</param>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// downsamplingFactor
        /// or
        /// inputFrequency
        /// or
        /// OutputKind</exception>
        public Differentiator (int downsamplingFactor, double inputFrequency, DifferentiationKind outputKind)
        {
            if (downsamplingFactor <= 0)
            {
                throw new ArgumentOutOfRangeException("downsamplingFactor", Resources.ArgumentOutOfRange_NeedNonNegNum);
            }
            if (inputFrequency <= 0.0)
            {
                throw new ArgumentOutOfRangeException("inputFrequency", Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            this.m_inputFrequency = inputFrequency;
            // For example, an input of 1000 Hz with factor 5 gives 200 Hz, and differences are
            // scaled by this rate.
            this.m_samplingFrequency = this.m_inputFrequency / downsamplingFactor;
            // The ring holds 2N+1 samples. The oldest, middle and newest points are N samples
            // apart, so with N=5 the size is 11 and they sit at offsets 0, 5 and 10.
            this.m_size = 2 * downsamplingFactor + 1;

            this.m_buffer = new double[this.m_size];
            this.OutputKind = outputKind;
            this.ResetFilter();
        }
        
        public override double Process (double value)
        {
            // Leading NaNs right after a reset are dropped without advancing the ring, so the
            // window fills only from the first real reading.
            if (( this.InternalIsResetPending) && (m_index == 0) && (double.IsNaN(value)))
            {
                return double.NaN;
            }

            this.m_buffer [this.m_index] = value;
            this.m_index++;
            if (this.m_index >= this.m_size)
            {
                this.m_index = 0;
                // The reset is considered complete only after one full pass has filled every slot.
                this.InternalIsResetPending = false;
            }

            return this.OutputFilter ();
        }

        public override void ResetFilter ()
        {
            this.InternalIsResetPending = true;
            this.m_index = 0;
            for (var index = 0; index < this.m_buffer.Length; index++)
            {
                this.m_buffer [index] = double.NaN;
            }
        }


        private double Pt0
        {
            get
            {
                // After the write and increment, m_index points at the oldest sample.
                return this.m_buffer[this.m_index];
            }
        }

        private double Pt1
        {
            get
            {
                // The middle sample: the oldest position plus size/2. For example, with size 11
                // and index 3 this is slot 8.
                var pos1 = (this.m_index + (this.m_size/2))%this.m_size;

                return this.m_buffer[pos1];
            }
        }

        private double Pt2
        {
            get
            {
                // The newest sample, one slot before m_index modulo the size.
                var pos2 = (this.m_index + (this.m_size - 1))%this.m_size;

                return this.m_buffer[pos2];
            }
        }

        private double OutputDisplacement ()
        {
            return this.Pt1;
        }

        private double OutputVelocity ()
        {
            var position0 = this.Pt0;
            var position2 = this.Pt2;

            if (double.IsNaN(position0) || double.IsNaN(position2))
            {
                return double.NaN;
            }

            // Central difference across 2N input samples, that is 2 intervals at the downsampled
            // rate. For example, at fs 200 with points 1.0 and 1.5 the result is 200×0.5/2 = 50.
            return m_samplingFrequency * (position2 - position0) / 2.0;
        }

        private double OutputAcceleration ()
        {
            var position0 = this.Pt0;
            var position1 = this.Pt1;
            var position2 = this.Pt2;
            if (double.IsNaN(position0) || double.IsNaN(position1) || double.IsNaN(position2))
            {
                return double.NaN;
            }

            // Second central difference over steps of N samples. It stays NaN until all three
            // points hold data.
            return this.m_samplingFrequency * this.m_samplingFrequency * (position2 - 2*position1 + position0);
        }

        /// <summary>
        /// Gets the displacement.
        /// </summary>
        /// <value>The displacement.</value>
        public double Displacement
        {
            get
            {
                return this.OutputDisplacement();
            }
        }

        /// <summary>
        /// Gets the velocity.
        /// </summary>
        /// <value>The velocity.</value>
        public double Velocity
        {
            get
            {
                return this.OutputVelocity();
            }
        }

        /// <summary>
        /// Gets the acceleration.
        /// </summary>
        /// <value>The acceleration.</value>
        public double Acceleration
        {
            get
            {
                return this.OutputAcceleration();
            }
        }

        /// <summary>
        /// Gets or sets the kind of the output.
        /// </summary>
        /// <value>The kind of the output.</value>
        public DifferentiationKind OutputKind 
        {
            get
            {
                if (this.OutputFilter == this.OutputDisplacement)
                {
                    return DifferentiationKind.Displacement;
                }

                if (this.OutputFilter == this.OutputVelocity)
                {
                    return DifferentiationKind.Velocity;
                }

                // Any delegate other than the first two is reported as Acceleration. The setter
                // only ever assigns one of the three.
                return DifferentiationKind.Acceleration;
            }

            set
            {
                switch (value)
                {
                    case DifferentiationKind.Displacement:
                        this.OutputFilter = this.OutputDisplacement;
                        break;
                    case DifferentiationKind.Velocity:
                        this.OutputFilter = this.OutputVelocity;
                        break;
                    case DifferentiationKind.Acceleration:
                        this.OutputFilter = this.OutputAcceleration;
                        break;
                    default:
                        throw new ArgumentOutOfRangeException("OutputKind", Resources.ArgumentOutOfRange_InvalidEnum);
                }
            }
        }

    }
}
