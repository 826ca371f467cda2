using System;
using System.Globalization;
using Meltazo.Calibration.Compensation;
using Meltazo.Calibration.Instrumentation;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// A reading from the XL-80 or XL-30 laser.
    /// </summary>
    [Serializable]
    public class XLInstrumentReading : InstrumentReading
    {
        /// <inheritdoc/>
        public XLInstrumentReading()
            : base(0,
                -1,
                0,
                    GetInstrumentErrorKind(0, Meltazo.Calibration.XLLaserSystem.Laser.XLInstrumentErrorKinds.NotAvailable)

                    )
        {
            // set variables to default values
            m_overflowKind = XLOverflowKinds.None;

            // mark the reading 'NotAvailable' per the base class initialization above.
            m_xlErrorKind = XLInstrumentErrorKinds.NotAvailable;
        }

        /// <summary>
        /// Construct a new instrument reading from the XL-80.
        /// </summary>
        /// <param name="value">The raw value.</param>
        /// <param name="instrument">The instrument for the timestamp and error kind.</param>
        /// <param name="expansionFactor">The expansion factor .</param>
        /// <param name="lambda">The lambda.</param>
        /// <param name="measurementParameters">The measurement Parameters</param>
        public XLInstrumentReading(
            double value, 
            XLInstrument instrument,
            MaterialExpansionReading expansionFactor, 
            LambdaReading lambda, 
            XLMeasurementParameters measurementParameters)
            : base(value, instrument.Timestamp, instrument.SignalStrength, GetInstrumentErrorKind(value, instrument.ErrorKinds))
        {
            // record the environmental parameters
            m_expansionFactor = expansionFactor;
            // These environmental readings are stored as given, so the reading records the
            // compensation values that applied when the sample was taken.
            m_lambda = lambda;
            m_measurementParameters = measurementParameters;

            // record error conditions
            m_overflowKind = instrument.OverflowKinds;

            m_rawCount = instrument.RawCount;

            // ErrorKinds is read again here; the base constructor also read it, and the status can
            // change between the two reads.
            XLInstrumentErrorKinds kind = instrument.ErrorKinds;
            // A NaN value with no error flag means no sample has arrived yet, so NotAvailable is
            // added to tell that case apart from a real fault.
            if ((kind & XLInstrumentErrorKinds.Error) == 0 && Double.IsNaN(value))
            {
                // this should only be true when there is no data yet because no
                // laser measurement has occurred, so add the 'not available' condition so 
                // the user can detect this separately.
                kind |= XLInstrumentErrorKinds.NotAvailable;
            }
            m_xlErrorKind = kind;
        }

        /// <summary>
        /// Reduces the XL flags to one base error kind by precedence: data or communications loss
        /// first, then NotReady, then other errors, then a NaN value as NotReady, then warnings,
        /// and None otherwise.
        /// </summary>
        private static InstrumentErrorKind GetInstrumentErrorKind(double value, XLInstrumentErrorKinds xlErrorKind)
        {
            InstrumentErrorKind errorkind = InstrumentErrorKind.None;
            if ((xlErrorKind & XLInstrumentErrorKinds.DataLoss) != 0
                || (xlErrorKind & XLInstrumentErrorKinds.CommunicationsError) != 0)
            {
                errorkind = InstrumentErrorKind.DataLoss;
            }
            else if ((xlErrorKind & XLInstrumentErrorKinds.NotReady) != 0)
            {
                errorkind = InstrumentErrorKind.NotReady;
            }
            else if ((xlErrorKind & XLInstrumentErrorKinds.Error) != 0)
            {
                errorkind = InstrumentErrorKind.Error;
            }
            else if (Double.IsNaN(value))
            {
                errorkind = InstrumentErrorKind.NotReady;
            }
            else if ((xlErrorKind & XLInstrumentErrorKinds.Warning) != 0)
            {
                errorkind = InstrumentErrorKind.Warning;
            }
            return errorkind;
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            System.Text.StringBuilder s = new System.Text.StringBuilder();
            s.Append(base.ToString());
            s.Append(System.Environment.NewLine);
            s.Append("RawCount: " + this.RawCount.ToString(CultureInfo.InvariantCulture));
            s.Append(System.Environment.NewLine);
            s.Append("XLErrorKind: " + this.XLInstrumentErrorKinds.ToString());
            s.Append(System.Environment.NewLine);
            s.Append("XLOverflowKind: " + OverflowKinds.ToString());
            s.Append(System.Environment.NewLine);

            // dump environmental details
            if (Lambda != null)
            {
                s.Append("Lambda: " + Lambda.ToString());
            }
            else
            {
                s.Append("Lambda is null");
            }
            s.Append(System.Environment.NewLine);

            // dump environmental details
            if (MaterialExpansionFactor != null)
            {
                s.Append("MaterialExpansionFactor: " + MaterialExpansionFactor.ToString());
            }
            else
            {
                s.Append("MaterialExpansionFactor is null");
            }
            s.Append(System.Environment.NewLine);
            if (XLMeasurementParameters != null)
            {
                s.Append("XLMeasurementParameters: " + XLMeasurementParameters.ToString());
            }
            else
            {
                s.Append("XLMeasurementParameters is null");
            }
            return (s.ToString());
        }

        /// <summary>
        /// Gets the comprehensive error details for what has occurred.
        /// </summary>
        public XLInstrumentErrorKinds XLInstrumentErrorKinds
        {
            get
            {
                return (m_xlErrorKind);
            }
        }

        /// <summary>
        /// Gets which axis caused the overflow condition.
        /// It is only valid to call this if <see cref="XLInstrumentErrorKinds"/> shows the
        /// instrument is in an overflow condition.
        /// </summary>
        /// <seealso cref="XLInstrumentErrorKinds"/>
        public new XLOverflowKinds OverflowKinds
        {
            get
            {
                return (m_overflowKind);
            }
        }

        /// <summary>
        /// Get the material expansion factor and units.
        /// </summary>
        public Reading MaterialExpansionFactor
        {
            get
            {
                return (m_expansionFactor);
            }
        }

        /// <summary>
        /// Get the wavelength compensation factor and units.
        /// </summary>
        public Reading Lambda
        {
            get
            {
                return (m_lambda);
            }
        }

        /// <summary>
        /// Get the raw 24-bit count from the XL.
        /// </summary>
        public double RawCount
        {
            get
            {
                return (m_rawCount);
            }
        }

        /// <summary>
        /// Get the current XL-specific measurement parameters.
        /// </summary>
        public XLMeasurementParameters XLMeasurementParameters
        {
            get
            {
                return (m_measurementParameters);
            }
        }

        /// <summary>
        /// Gets a values indicating whether the XL-80/30 can generate clearable errors.
        /// </summary>
        public override bool IsClearErrorRequired
        {
            get
            {
                XLInstrumentErrorKinds kinds = XLInstrumentErrorKinds.BeamLoss
                            | XLInstrumentErrorKinds.Overspeed;
                return !((this.XLInstrumentErrorKinds & kinds) == 0);
            }
        }

        /// <summary>
        /// Gets a value indicating whether the instrument needs to restart communications.
        /// </summary>
        public override bool IsRestartRequired
        {
            get
            {
              // Only DataLoss requires restarting communications; a communications error maps to
              // DataLoss in the base kind but does not set this flag.
              return !((this.XLInstrumentErrorKinds & XLInstrumentErrorKinds.DataLoss) == 0);
            }
        }
        
        /// <summary>
        /// Gets a value indicating whether the instrument needs to reset the position.
        /// </summary>
        public override bool IsResetPositionRequired
        {
            get
            {
              return !((this.XLInstrumentErrorKinds & XLInstrumentErrorKinds.Overflow) == 0);
            }
        }

        private XLInstrumentErrorKinds m_xlErrorKind;
        private XLOverflowKinds m_overflowKind;
        private MaterialExpansionReading m_expansionFactor;
        private LambdaReading m_lambda;
        private XLMeasurementParameters m_measurementParameters;
        private double m_rawCount;
    }
}
